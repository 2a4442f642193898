namespace Valvalin.OutLookExpress
{
    /// <summary>
    /// A message of the Outlook Express store, as its MIME text: the same as a Poco message.
    /// </summary>
    public class OutLookExpressMessage : Poco.PocoMessage
    {
        public void SetMime(string mime)
        {
            AddMime(mime);
        }
    }
}
