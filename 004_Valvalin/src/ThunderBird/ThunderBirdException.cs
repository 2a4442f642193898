/*
 * Exception subclass that passes the usual three constructor forms straight to Exception.
 */
using System;

namespace Valvalin.ThunderBird
{
    public class ThunderBirdException : Exception
    {
        public ThunderBirdException() : base() { }
        public ThunderBirdException(string message) : base(message) { }
        public ThunderBirdException(string message, Exception inner)
            : base(message,inner) { }

    }
}
