/*
 * Exception type for import failures, with the three usual constructors passing message and inner
 * exception to Exception.
 */
using System;

namespace Valvalin.Common
{
    class ImportException : Exception
    {
        public ImportException()
        {
        }

        public ImportException(String message) : base(message)
        {
        }

        public ImportException(String message, Exception inner) : base(message, inner)
        {
        }
    }    
}
