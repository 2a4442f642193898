namespace Valvalin.OutLookExpress
{
    /// <summary>
    /// Receives each folder found while walking the Outlook Express store.
    /// </summary>
    public abstract class OutLookExpressFolderListener
    {
        public abstract void OnFolder(OESTORE.OEFolder folder);
    }
}
