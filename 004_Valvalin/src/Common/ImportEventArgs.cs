using System;

namespace Valvalin.Common
{
    /// <summary>
    /// The argument of the folders' import events; no member of it is read.
    /// </summary>
    public class ImportEventArgs : EventArgs
    {
    }
}
