// Stand-in for the Outlook Express store COM library, which no registry serves: only the members
// that this project's code calls, over a folder tree on disk. The folder named by the environment
// variable OESTORE_ROOT is the store: each directory in it is a folder (its subdirectories are the
// folder's children), each .eml file a message. First/next walks go in the order of the names.
// MimeKit reads the messages.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MimeKit;

namespace OESTORE
{
    /// <summary>A MIME property id; the stand-in numbers a message's header fields in their order.</summary>
    public enum tagOEAPIMIMEPROPID
    {
    }

    public interface OEFolderManager
    {
        OEFolder GetFirstFolder();
        OEFolder GetNextFolder();
    }

    /// <summary>Walks the store's top-level folders.</summary>
    public class OEFolderManagerClass : OEFolderManager
    {
        private readonly Walk<OEFolder> folders = new Walk<OEFolder>(() => OEFolder.Children(Environment.GetEnvironmentVariable("OESTORE_ROOT")));

        public OEFolder GetFirstFolder() { return folders.First(); }
        public OEFolder GetNextFolder() { return folders.Next(); }
    }

    public class OEFolder
    {
        private readonly string path;
        private readonly Walk<OEFolder> children;
        private readonly Walk<OEMessage> messages;

        internal OEFolder(string path)
        {
            this.path = path;
            children = new Walk<OEFolder>(() => Children(path));
            messages = new Walk<OEMessage>(() => Directory.GetFiles(path, "*.eml").OrderBy(f => f, StringComparer.Ordinal).Select(f => (OEMessage)new OEMessageClass(f)).ToList());
        }

        internal static List<OEFolder> Children(string path)
        {
            if (string.IsNullOrEmpty(path) || !Directory.Exists(path))
                return new List<OEFolder>();
            return Directory.GetDirectories(path).OrderBy(d => d, StringComparer.Ordinal).Select(d => new OEFolder(d)).ToList();
        }

        public string Name() { return System.IO.Path.GetFileName(path); }
        public int GetSubFolderCount() { return Children(path).Count; }
        public OEFolder GetFirstChild() { return children.First(); }
        public OEFolder GetNextChild() { return children.Next(); }
        public OEMessage GetFirstMessage() { return messages.First(); }
        public OEMessage GetNextMessage() { return messages.Next(); }
    }

    public interface OEMessage
    {
        int GetBodyHandle(int parent, int index);
        string GetFirstBodyProp(int body, out int propId);
        string GetBodyProp(int body, tagOEAPIMIMEPROPID propId, out int statusBits);
        string GetNextBodyProp(out int propId);
        string GetAllSource();
        int GetFirstAttachment();
        int GetNextAttachment();
        string GetFilename(int attachment);
        string GetBodyDisplayName(int attachment);
    }

    /// <summary>
    /// A message: its body handle 0 is the whole message, whose properties are its header fields;
    /// attachments are numbered from 1, 0 meaning none.
    /// </summary>
    public class OEMessageClass : OEMessage
    {
        private readonly string source;
        private readonly MimeMessage message;
        private int prop = -1;
        private int attachment;

        internal OEMessageClass(string file)
        {
            source = File.ReadAllText(file);
            message = MimeMessage.Load(file);
        }

        public int GetBodyHandle(int parent, int index) { return 0; }

        public string GetFirstBodyProp(int body, out int propId)
        {
            prop = -1;
            return GetNextBodyProp(out propId);
        }

        public string GetNextBodyProp(out int propId)
        {
            if (prop + 1 >= message.Headers.Count)
            {
                propId = -1;
                return null;
            }
            propId = ++prop;
            return message.Headers[prop].Field;
        }

        public string GetBodyProp(int body, tagOEAPIMIMEPROPID propId, out int statusBits)
        {
            int index = (int)propId;
            statusBits = index >= 0 && index < message.Headers.Count ? 1 : 0;
            return statusBits == 0 ? null : message.Headers[index].Value;
        }

        public string GetAllSource() { return source; }

        public int GetFirstAttachment()
        {
            attachment = 0;
            return GetNextAttachment();
        }

        public int GetNextAttachment()
        {
            attachment = attachment < message.Attachments.Count() ? attachment + 1 : 0;
            return attachment;
        }

        public string GetFilename(int attachment)
        {
            MimePart part = message.Attachments.ElementAt(attachment - 1) as MimePart;
            return part == null ? null : part.FileName;
        }

        public string GetBodyDisplayName(int attachment)
        {
            return message.Attachments.ElementAt(attachment - 1).ContentType.Name;
        }
    }

    /// <summary>A first/next walk over a list made when the walk starts.</summary>
    internal class Walk<T> where T : class
    {
        private readonly Func<List<T>> items;
        private List<T> list = new List<T>();
        private int index = -1;

        public Walk(Func<List<T>> items) { this.items = items; }

        public T First()
        {
            list = items();
            index = -1;
            return Next();
        }

        public T Next()
        {
            return ++index < list.Count ? list[index] : null;
        }
    }
}
