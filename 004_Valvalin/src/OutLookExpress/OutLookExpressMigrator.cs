/*
 * Reads folders, messages and contacts through the OESTORE and NKTWABLib libraries and reports
 * each item to a listener instead of returning it. The folder methods call the folder listener's
 * OnFolder. MigrateMessages turns each OEMessage into a Chilkat.Email and passes its MIME text to
 * the message listener. OpenContactStore copies each address book contact into an
 * OutLookExpressContactInfo for the contact listener. Listeners are stored in fields, so
 * LoadFolders relies on one set earlier by EnumerateStores or OpenFolderStores.
 */
namespace Valvalin.OutLookExpress
{
    using System;
    using Valvalin.Common;

    public class OutLookExpressMigrator
    {
        private MessageEventListener messageListener;
        private OutLookExpressFolderListener folderListener;
        private ContactEvent contactsListener;
        private OESTORE.OEFolderManager manager = new OESTORE.OEFolderManagerClass();
        private ImportFolder importFolder = new ImportFolder();

        public OutLookExpressMigrator()
        {
        }

        /// <summary>
        /// Walks the top-level folders with a manager of its own rather than the manager field, and
        /// reports every folder except the one named "Local Folders".
        /// </summary>
        public void EnumerateStores(OutLookExpressFolderListener listener)
        {
            folderListener = listener;
            OESTORE.OEFolderManager mgr = new OESTORE.OEFolderManagerClass();
            OESTORE.OEFolder f = mgr.GetFirstFolder();

            while (f != null)
            {
                // Skip Local Folders
                if (f.Name() != "Local Folders")
                    folderListener.OnFolder(f);

                    // The if above covers only the OnFolder call, so this advance runs for every
                    // folder, skipped ones included; without it the loop would not end.
                    f= mgr.GetNextFolder();
            }
        }

        /// <summary>
        /// Reports this folder and then every descendant, depth first, with each folder reported
        /// before its own children.
        /// </summary>
        public void LoadFolders(OESTORE.OEFolder folder)
        {
                folderListener.OnFolder(folder);

            for (OESTORE.OEFolder f = folder.GetFirstChild(); f != null; f = folder.GetNextChild())
            {
                LoadFolders(f);
            }
        }

        /// <summary>
        /// Reports only the direct children of the folder, not deeper levels; a folder without
        /// subfolders reports nothing.
        /// </summary>
        public void OpenFolderStores(OESTORE.OEFolder folder, OutLookExpressFolderListener listener)
        {
            folderListener = listener;
            OESTORE.OEFolder f;

            if (folder.GetSubFolderCount() > 0)
            {
                for (f = folder.GetFirstChild(); f != null; f = folder.GetNextChild())
                {
                    folderListener.OnFolder(f);
                }
            }
        }

        /// <summary>
        /// A null folder throws ImportException; otherwise each message goes to AddMessage in the
        /// order the folder returns them.
        /// </summary>
        public void MigrateMessages(OESTORE.OEFolder folder, MessageEventListener listener)
        {
            messageListener = listener;
            OESTORE.OEMessage oeMessage;

            if (folder == null)
                throw new ImportException("Message folder reference is null.");

            oeMessage = folder.GetFirstMessage();
            while (oeMessage != null)
            {
                AddMessage(oeMessage);
                oeMessage = folder.GetNextMessage();
            }		
        }

        /// <summary>
        /// Static, so it counts the messages added by all instances together.
        /// </summary>
        static int index = 0;
        public void AddMessage(OESTORE.OEMessage message)
        {
            Chilkat.Email email = new Chilkat.Email();
            email.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE");
            // The handle returned here is passed on as the rootBody whose properties
            // FillBodyProperties reads.
            int props = message.GetBodyHandle(0, 0);
            FillBodyProperties(props, message, email);
            email.SetFromMimeText(message.GetAllSource());
            messageListener.OnMessage(email.GetMime());
            index++;
        }

        /// <summary>
        /// Walks the body's properties until propID is -1. To, From, Date and Subject are copied
        /// only when the property's status bits are nonzero; any other name is ignored.
        /// </summary>
        public void FillBodyProperties(int rootBody, OESTORE.OEMessage message, Chilkat.Email email)
        {
            string prop;
            int propID;
            prop = message.GetFirstBodyProp(rootBody, out propID);

            while (propID != -1)
            {
                int nStatusBits;
                string bodyProp;
                bodyProp = message.GetBodyProp(rootBody, (OESTORE.tagOEAPIMIMEPROPID)propID, out nStatusBits);
                if (nStatusBits != 0)
                {
                    if (prop == "To")
                    {
                        email.AddTo("", bodyProp);
                    }
                    else if (prop == "From")
                    {
                        email.FromAddress = bodyProp;
                    }
                    else if (prop == "Date")
                    {
                        // A date that is null, unparsable or otherwise rejected falls back to the
                        // current time.
                        try
                        {
                            email.EmailDate = DateTime.Parse(bodyProp);
                        }
                        catch (ArgumentNullException aEx)
                        {
                            email.EmailDate = System.DateTime.Now;
                        }
                        catch (FormatException fEx)
                        {
                            email.EmailDate = System.DateTime.Now;
                        }
                        catch (ArgumentException argEx)
                        {
                            email.EmailDate = System.DateTime.Now;
                        }
                    }
                    else if (prop == "Subject")
                    {
                        email.Subject = bodyProp;
                    }
                }
                prop = message.GetNextBodyProp(out  propID);
            }
        }

        /// <summary>
        /// Adds attachments while the handle is nonzero. An empty or null file name falls back to
        /// the body display name, and that name is passed as the file to attach.
        /// </summary>
        public void GetMessageAttachments(OESTORE.OEMessage msg, Chilkat.Email email)
        {
            int iAtt = msg.GetFirstAttachment();

            while (iAtt != 0)
            {
                string filename = msg.GetFilename(iAtt);
                if (filename == "" || filename == null)
                {
                    filename = msg.GetBodyDisplayName(iAtt);
                }
               
                email.AddFileAttachment(filename);
                iAtt = msg.GetNextAttachment();

            }
        }

        #region Contacts
        /// <summary>
        /// Takes the subfolder at index 1 of the address book's root folder and reads its contacts
        /// at indexes 1, 2, 3 and so on until the indexer gives null.
        /// </summary>
        public void OpenContactStore(ContactEvent listener)
        {
            contactsListener = listener;
            int idx = 1;
            NKTWABLib.NKTWAB theWAB = new NKTWABLib.NKTWABClass();
            NKTWABLib.Folder theFolder = theWAB.RootFolder;
            NKTWABLib.Folders theSubFolders = theFolder.Folders;
            NKTWABLib.Folder pabStorage = theSubFolders[1];
            NKTWABLib.IContacts contacts = pabStorage.Contacts;

            NKTWABLib.IContact contact = contacts[idx];

            while (contact != null)
            {
                // Each contact gets a new info object; MiddleName is stored as SecondName,
                // DisplayName as EmailDisplayName and BusinessDepartment as Department.
                OutLookExpressContactInfo info = new OutLookExpressContactInfo();
                info.BusinessCity = contact.BusinessAddressCity;
                info.BusinessCountry = contact.BusinessAddressCountry;
                info.BusinessPostalCode = contact.BusinessAddressPostalCode;
                info.BusinessState = contact.BusinessAddressState;
                info.BusinessStreet = contact.BusinessAddressStreet;
                info.BusinessFax = contact.BusinessFaxNumber;
                info.BusinessPhone = contact.BusinessTelephoneNumber;
                info.Company = contact.CompanyName;
                info.Email1Address = contact.Email1Address;
                info.Email2Address = contact.Email2Address;
                info.Email3Address = contact.Email3Address;
                info.EmailDisplayName = contact.DisplayName;
                info.FirstName = contact.FirstName;
                info.LastName = contact.LastName;
                info.SecondName = contact.MiddleName;
                info.HomeCity = contact.HomeAddressCity;
                info.HomeCountry = contact.HomeAddressCountry;
                info.HomeFax = contact.HomeFaxNumber;
                info.HomePhone = contact.HomeTelephoneNumber;
                info.HomePostalCode = contact.HomeAddressPostalCode;
                info.HomeState = contact.HomeAddressState;
                info.HomeStreet = contact.HomeAddressStreet;
                info.JobTitle = contact.JobTitle;
                info.MobilePhone = contact.MobileTelephoneNumber;
                info.Pager = contact.PagerTelephoneNumber;
                info.Title = contact.Title;
                info.Department = contact.BusinessDepartment;
                contactsListener.OnContact(info);
                idx++;

                contact = contacts[idx];
            }
        }
	#endregion

    }
}
