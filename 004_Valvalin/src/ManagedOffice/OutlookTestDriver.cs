/*
 * Console program that exercises the Outlook wrapper end to end: it obtains an Outlook
 * application, opens the Inbox when no explorer window exists, and prints the subject, size and
 * body format of each mail item in the active explorer's folder. It then subscribes to explorer
 * events until Enter is pressed. Finally it creates, saves and deletes a test mail and forces a
 * garbage collection, waiting for pending finalizers before exit.
 */
using System;
using ManagedOffice;

namespace ManagedOffice
{
    class OutlookTestDriver
    {
        static void Main(string[] args)
        {
            // Debug output is routed to the console and flushed after each write, so trace lines
            // interleave with the program's own output.
            System.Diagnostics.Debug.AutoFlush = true;
            System.Diagnostics.Debug.Listeners.Add(
                new System.Diagnostics.TextWriterTraceListener(Console.Out));

            Console.WriteLine("Starting Outlook...");

            using (Application outlook = OutlookApplication.Create())
            {
                // Displaying the Inbox opens an explorer window, so ActiveExplorer below has one
                // to return.
                if (0 == outlook.Explorers.Count)
                {
                    using (NameSpace ns = outlook.Session)
                    using (MAPIFolder folder = ns.GetDefaultFolder(OlDefaultFolders.olFolderInbox))
                        folder.Display();
                }

                using (Explorer ex = outlook.ActiveExplorer())
                {
                    using (MAPIFolder folder = ex.CurrentFolder)
                    {
                        foreach (Object item in folder.Items)
                        {
                            // Each item is first wrapped as the generic Common interface to read
                            // its Class; only mail items are wrapped again as MailItem to reach
                            // the mail-specific members.
                            using (Common com = (Common)COMWrapper.Wrap(item, typeof(Common)))
                                if (com.Class == OlObjectClass.olMail)
                                {
                                    MailItem mail = (MailItem)COMWrapper.Wrap(item, typeof(MailItem));
                                    Console.WriteLine(mail.Subject);
                                    Console.WriteLine(mail.Size);
                                    Console.WriteLine(mail.BodyFormat);
                                }
                        }
                    }

                    // The handlers are attached only for the interactive pause; removing them with
                    // new delegate instances works because delegates compare equal by target and
                    // method.
                    ex.Activated += new EventHandler(Explorer_Activated);
                    ex.Deactivated += new EventHandler(Explorer_Deactivated);
                    ex.FolderSwitch += new EventHandler(Explorer_FolderSwitch);
                    ex.SelectionChange += new EventHandler(Explorer_SelectionChange);

                    Console.WriteLine("Select a different folder or item in Outlook...");
                    Console.WriteLine("Then press Enter.");
                    Console.ReadLine();

                    ex.FolderSwitch -= new EventHandler(Explorer_FolderSwitch);
                    ex.SelectionChange -= new EventHandler(Explorer_SelectionChange);
                    ex.Deactivated -= new EventHandler(Explorer_Deactivated);
                    ex.Activated -= new EventHandler(Explorer_Activated);
                }

                
                // CreateItem returns a raw COM object, so it is wrapped as MailItem before its
                // properties are set; the message is saved and then deleted.
                object o = outlook.CreateItem(OlItemType.olMailItem);
                
                using (MailItem mail = (MailItem)COMWrapper.Wrap(o, typeof(MailItem)))
                {
                    mail.Subject = "Test Message";
                    mail.Body = "This is a text message";
                    mail.Save();

                    mail.Delete();
                }

                Console.WriteLine("Waiting for finalizers...");
                // Collect followed by WaitForPendingFinalizers lets wrappers that were not
                // disposed finish finalizing before the final prompt.
                GC.Collect();
                GC.WaitForPendingFinalizers();
                Console.WriteLine("Press Enter");
                Console.ReadLine();
            }
        }

        static void Explorer_Activated(object sender, EventArgs e)
        {
            Console.WriteLine("Activated! [{0}]", ((Explorer)sender).Caption);
        }

        static void Explorer_Deactivated(object sender, EventArgs e)
        {
            Console.WriteLine("Deactivated! [{0}]", ((Explorer)sender).Caption);
        }

        static void Explorer_FolderSwitch(object sender, EventArgs e)
        {
            // CurrentFolder is read when the event fires, so the printed path is the folder just
            // switched to.
            Console.WriteLine("Folder switched! [{0}]", ((Explorer)sender).CurrentFolder.FullFolderPath);
        }

        static void Explorer_SelectionChange(object sender, EventArgs e)
        {
            Console.WriteLine("Selection changed! [{0}]", ((Explorer)sender).Caption);
        }

    }
}
