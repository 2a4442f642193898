/*
 * Translates mailbox folder names to target names through a case-sensitive table, and names with
 * no entry pass through unchanged. The constructor loads the defaults through the virtual
 * SetDefaultMappingNames, so a subclass override replaces the whole default set; AddMboxMapping
 * can add entries afterwards.
 */
namespace Valvalin.Common
{
    using System;

    public class MboxMapping
    {
        protected System.Collections.Hashtable ht = new System.Collections.Hashtable();


        public MboxMapping()
        {
            SetDefaultMappingNames();
        }

        /// <summary>
        ///  AddMboxMapping will add an old mbox name and 
        ///  an associated new mbox name.  Returns false
        ///  if the name already exists.
        /// </summary>
        public virtual bool AddMboxMapping(string mboxName, string mappedName)
        {
            if (!ht.ContainsKey(mboxName))
            {
                ht.Add(mboxName, mappedName);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Hashtable.Add throws on a key already present, so this can run only once per instance.
        /// </summary>
        public virtual void SetDefaultMappingNames()
        {
            ht.Add("In", "Inbox");
            ht.Add("Out", "Outbox");
            ht.Add("Trash", "Deleted");
            ht.Add("Deleted Items", "Deleted");
            ht.Add("Sent Items", "Sent");
            ht.Add("Junk E-mail", "Junk");
            ht.Add("Junk Mail", "Junk");
            ht.Add("Unsent Messages", "Outbox");
        }

        /// <summary>
        /// A null name throws ArgumentException, while an unknown name is returned as given.
        /// </summary>
        public virtual string GetMappedMailBoxName(string inName)
        {
            if (inName != null)
            {
                if (ht.ContainsKey(inName))
                    return ht[inName].ToString();
                return inName;
            }
            else
                throw new ArgumentException("No folder name given for mapping.");
        }

    }
}
