/*
 * Defines the delegate shape used to pass folder progress notices as plain strings.
 */
namespace Valvalin.Common
{
    public abstract class FolderEvents_Handler
    {
        public delegate void FolderEvents_OnNewMessageHandler(string msg);
    }
}
