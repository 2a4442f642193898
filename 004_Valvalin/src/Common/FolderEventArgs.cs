/*
 * Event data for import progress. FolderEventArgs carries a folder name, flags for folder or mail
 * processing, a status text and a running message count. AccountEventArgs wraps one account
 * message string.
 */
using System;

namespace Valvalin.Common
{
    public class FolderEventArgs : EventArgs
    {
        private readonly bool processingMail = false;
        private readonly bool processingFolder = false;
        private string folderName = String.Empty;
        private string statusMessage = String.Empty;
        private int messageCount = 0;


        public FolderEventArgs(string name, bool isFolder, bool isMail)
        {
            folderName = name;
            processingFolder = isFolder;
            processingMail = isMail;
        }

        public string CurrentFolder
        {
            get
            {
                return folderName;
            }
        }

        public string StatusMessage
        {
            get
            {
                // With the folder flag set, the text is built from the folder name and
                // statusMessage is ignored. Otherwise it is "Item: " plus whatever
                // SetStatusMessage stored, or just "Item: " if nothing was set.
                if (processingFolder == true)
                    return CurrentFolder + " Folder added...";
                else
                    return "Item: " + statusMessage;
            }
        }

        public int MessageCount
        {
            get
            {
                return messageCount;
            }
        }

        //Setters

        public void SetMessageCount(int count)
        {
            // Adds to the count rather than replacing it: SetMessageCount(3) then
            // SetMessageCount(2) gives MessageCount 5.
            messageCount += count;
        }

        public void SetStatusMessage(string msg)
        {
            statusMessage = msg;
        }
    }

    public class AccountEventArgs : EventArgs
    {
        private string messageInfo;

        public AccountEventArgs(string info)
        {
            messageInfo = info;
        }

        public string Message
        {
            get
            {
                return messageInfo;
            }
        }
    }
}
