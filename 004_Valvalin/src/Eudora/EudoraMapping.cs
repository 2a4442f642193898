/*
 * Supplies a different default name table to MboxMapping. The base constructor calls this
 * override, so only these eight entries load, and Trash, Junk E-mail and Unsent Messages get
 * Eudora- prefixed targets.
 */
namespace Valvalin.Eudora
{
    using Common;

    public class EudoraMapping : MboxMapping
    {
        public EudoraMapping() { }

        public override void SetDefaultMappingNames()
        {
            ht.Add("In", "Inbox");
            ht.Add("Out", "Outbox");
            ht.Add("Trash", "Eudora-Trash");
            ht.Add("Deleted Items", "Deleted");
            ht.Add("Sent Items", "Sent");
            ht.Add("Junk E-mail", "Eudora-Junk E-mail");
            ht.Add("Junk Mail", "Junk");
            ht.Add("Unsent Messages", "Eudora-Unsent Messages");
        }
    }
}
