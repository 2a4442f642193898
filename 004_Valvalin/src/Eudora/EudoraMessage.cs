namespace Valvalin.Eudora
{
    /// <summary>
    /// A message of a Eudora mailbox, as its MIME text: the same as a Poco message.
    /// </summary>
    public class EudoraMessage : Poco.PocoMessage
    {
    }
}
