/*
 * Walks Outlook's MAPI namespace through ManagedOffice wrappers and pushes what it finds to
 * listener objects. Folders go to a FolderEventListener, each mail item goes to a
 * MessageEventListener as Chilkat MIME text, and the contacts and distribution lists of the
 * default contacts folder go to their own listeners. Before any item is wrapped as a MailItem,
 * ContactItem or DistListItem, its class is read through a Common wrapper, so only items of the
 * wanted class are converted. MigrateMessages works on any MAPIFolder, such as one that
 * OpenFolderStore reported. MessageAdded is raised after each mail has been handed to the
 * listener.
 */
using System;
using ManagedOffice;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    /// <summary>
    /// Reads Outlook through ManagedOffice: the folders of its stores, each mail item as MIME text,
    /// and the contacts and distribution lists of the contacts folder. Collections count from 1.
    /// </summary>
    public class OutLookMigrator
    {
        /// <summary>
        /// Raised once for each mail, after its MIME text and read flag reach the listener. It
        /// carries the folder's last path part, the To line, the sender address, the subject and
        /// the received time. It is skipped when there are no subscribers.
        /// </summary>
        public event FolderDelegate MessageAdded;

        /// <summary>
        /// Reports the folders of every store of the MAPI namespace.
        /// </summary>
        public void EnumerateStores(Application app, FolderEventListener listener)
        {
            // Each top-level folder of the namespace is a store. Only the children of each store
            // are reported, not the store folder itself.
            Folders stores = app.GetNamespace("MAPI").Folders;
            for (int i = 1; i <= stores.Count; i++)
                OpenFolderStore(app, stores[i], listener);
        }

        /// <summary>
        /// Reports the folder's subfolders, each under the last part of its folder path.
        /// </summary>
        public void OpenFolderStore(Application app, MAPIFolder folder, FolderEventListener listener)
        {
            Folders folders = folder.Folders;
            for (int i = 1; i <= folders.Count; i++)
            {
                MAPIFolder child = folders[i];
                listener.OnFolder(app, child, FolderName(child));
            }
        }

        /// <summary>
        /// Takes the text after the last backslash, so \\Mailbox\Inbox gives Inbox. A path with no
        /// backslash gives -1 + 1 = 0, which keeps the whole path.
        /// </summary>
        private static string FolderName(MAPIFolder folder)
        {
            string path = folder.FullFolderPath;
            return path.Substring(path.LastIndexOf('\\') + 1);
        }

        /// <summary>
        /// Hands on each mail item of the folder as MIME text with its read flag; other items are
        /// passed over.
        /// </summary>
        public void MigrateMessages(Application app, MAPIFolder folder, MessageEventListener listener)
        {
            Items items = folder.Items;
            for (int i = 1; i <= items.Count; i++)
            {
                object item = items[i];
                // The class is checked before the wrap into MailItem, so items of any other class
                // are skipped rather than cast.
                if (ItemClass(item) != OlObjectClass.olMail)
                    continue;
                MailItem mail = (MailItem)COMWrapper.Wrap(item, typeof(MailItem));
                Chilkat.Email email = new Chilkat.Email();
                // Builds the From value as "Name <address>" from the two sender fields.
                email.From = mail.SenderName + " <" + mail.SenderEmailAddress + ">";
                Recipients recipients = mail.Recipients;
                for (int r = 1; r <= recipients.Count; r++)
                {
                    Recipient recipient = recipients[r];
                    // Only CC and BCC are told apart. Every other recipient type lands in To.
                    if (recipient.Type == (int)olMailRecipientType.olCC)
                        email.AddCC(recipient.Name, recipient.Address);
                    else if (recipient.Type == (int)olMailRecipientType.olBcc)
                        email.AddBcc(recipient.Name, recipient.Address);
                    else
                        email.AddTo(recipient.Name, recipient.Address);
                }
                email.Subject = mail.Subject;
                email.EmailDate = mail.ReceivedTime;
                // HTMLBody is preferred. When it is null or empty, the plain Body is used but is
                // still set through SetHtmlBody.
                email.SetHtmlBody(string.IsNullOrEmpty(mail.HTMLBody) ? mail.Body : mail.HTMLBody);
                listener.OnMessage(email.GetMime());
                // Called right after OnMessage with the negation of UnRead, so true means the mail
                // was read.
                listener.SetReadFlag(!mail.UnRead);
                if (MessageAdded != null)
                    MessageAdded(this, new MessageEventArgs(FolderName(folder), mail.To, email.FromAddress, mail.Subject, mail.ReceivedTime));
            }
        }

        private static OlObjectClass ItemClass(object item)
        {
            // The Common wrapper only reads Class, and the using block disposes it straight after.
            using (ManagedOffice.Common common = (ManagedOffice.Common)COMWrapper.Wrap(item, typeof(ManagedOffice.Common)))
                return common.Class;
        }

        /// <summary>
        /// Contacts and distribution lists are both read from the Items of the default contacts
        /// folder and then told apart by class.
        /// </summary>
        private static Items ContactItems(Application app)
        {
            return app.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items;
        }

        /// <summary>
        /// Sends one OnContact for each contact item, copying the fields into a new
        /// OutLookContactInfo. MiddleName is stored as SecondName and Companies as Company.
        /// </summary>
        public void OpenContactsStore(Application app, OutLookContactEvent listener)
        {
            Items items = ContactItems(app);
            for (int i = 1; i <= items.Count; i++)
            {
                object item = items[i];
                if (ItemClass(item) != OlObjectClass.olContact)
                    continue;
                ContactItem contact = (ContactItem)COMWrapper.Wrap(item, typeof(ContactItem));
                OutLookContactInfo info = new OutLookContactInfo();
                info.Title = contact.Title;
                info.FirstName = contact.FirstName;
                info.SecondName = contact.MiddleName;
                info.LastName = contact.Lastname;
                info.Email1Address = contact.Email1Address;
                info.EmailDisplayName = contact.Email1DisplayName;
                info.Email2Address = contact.Email2Address;
                info.Company = contact.Companies;
                info.Department = contact.Department;
                info.BusinessStreet = contact.BusinessAddressStreet;
                info.BusinessCity = contact.BusinessAddressCity;
                info.BusinessPostalCode = contact.BusinessAddressPostalCode;
                info.BusinessCountry = contact.BusinessAddressCountry;
                info.BusinessPhone = contact.BusinessTelephoneNumber;
                info.HomeStreet = contact.HomeAddressStreet;
                info.HomeCity = contact.HomeAddressCity;
                info.HomePostalCode = contact.HomeAddressPostalCode;
                info.HomeCountry = contact.HomeAddressCountry;
                info.HomePhone = contact.HomeTelephoneNumber;
                info.MobilePhone = contact.MobileTelephoneNumber;
                listener.OnContact(info);
            }
        }

        public void MigrateDistributionLists(Application app, OutLookDistributionListEvent listener)
        {
            Items items = ContactItems(app);
            for (int i = 1; i <= items.Count; i++)
            {
                object item = items[i];
                if (ItemClass(item) != OlObjectClass.olDistributionList)
                    continue;
                DistListItem list = (DistListItem)COMWrapper.Wrap(item, typeof(DistListItem));
                OutLookDistributionListInfo info = new OutLookDistributionListInfo();
                info.ListName = list.DLName;
                // ToLower uses the current culture.
                info.LowerCaseListName = list.DLName.ToLower();
                // Members are fetched by 1-based index up to MemberCount, and only each member's
                // address is kept.
                for (int m = 1; m <= list.MemberCount; m++)
                    info.ListItems.Add(list.GetMember(m).Address);
                listener.OnDistributionList(info);
            }
        }
    }
}
