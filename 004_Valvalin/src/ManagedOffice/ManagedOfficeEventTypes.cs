using System;

namespace ManagedOffice
{
    /// <summary>An Outlook item window; no member is used.</summary>
    public interface Inspector { }

    /// <summary>A custom property of an Outlook item; no member is used.</summary>
    public interface UserProperty { }

    public class BeforeFolderSwitchEventArgs : EventArgs { }

    public class BeforeViewSwitchEventArgs : EventArgs { }

    /// <summary>Receives an Explorer's COM events, which no job of this library uses.</summary>
    public class ExplorerEventSink { }
}
