// Reads a mail client's data through Valvalin, as a migration tool does: its folders with each
// message's From, To, Subject and Date, its contacts, distribution lists and accounts.
// Usage: Example.exe [client], where client is ThunderBird (the default), Eudora, Poco,
// OutlookExpress or Outlook; or Example.exe Builder [client ...]: the installed clients, then the
// named ones processed through Builder.
using System;
using Valvalin;
using Valvalin.Eudora;
using Valvalin.OutLook;
using Valvalin.OutLookExpress;
using Valvalin.Poco;

static class Example
{
    static void Main(string[] args)
    {
        string name = args.Length > 0 ? args[0] : "ThunderBird";
        if (name == "Builder")
        {
            Builder builder = new Builder();
            Console.WriteLine("Available: " + string.Join(", ", ToArray(builder.AvailableClients())));
            System.Collections.Specialized.StringCollection selected = new System.Collections.Specialized.StringCollection();
            for (int i = 1; i < args.Length; i++)
                selected.Add(args[i]);
            builder.ProcessSelectedClients(selected);
            foreach (IClient processed in builder.ProcessedClients)
                Print(processed);
            return;
        }
        IClient client;
        switch (name)
        {
            case "ThunderBird": client = new ThunderBirdClientBuilder(); break;
            case "Eudora": client = new EudoraClientBuilder(); break;
            case "Poco": client = new PocoClientBuilder(); break;
            case "OutlookExpress": client = new OutLookExpressBuilder(); break;
            case "Outlook": client = new OutLookClientBuilder(); break;
            default: Console.WriteLine("Unknown client: " + name); return;
        }
        Print(client);
    }

    static void Print(IClient client)
    {
        Console.WriteLine("Client: " + client.ClientName);
        PrintFolders(client.Folders, "");
        foreach (IContact contact in client.Contacts)
            Console.WriteLine("Contact: {0} {1} <{2}>, home {3}, {4} {5}, phone {6}; work {7}, {8}, phone {9}",
                contact.FirstName, contact.LastName, contact.Email1Address, contact.HomeStreet, contact.HomePostalCode,
                contact.HomeCity, contact.HomePhone, contact.Company, contact.BusinessCity, contact.BusinessPhone);
        if (client.DistributionLists != null)
            foreach (IDistList list in client.DistributionLists)
                Console.WriteLine("List: {0} ({1}): {2}", list.ListName, list.ListNickName, string.Join(", ", ToArray(list.ListItems)));
        foreach (IAccount account in client.Accounts)
            Console.WriteLine("Account: {0} <{1}>, incoming {2}:{3} as {4}, SMTP {5}:{6}{7}",
                account.DisplayAs, account.POP3EmailAddress, account.POP3Server, account.POP3Port, account.POP3UserName,
                account.SMTPServer, account.SMTPPort, account.IsDefaultAccount ? ", default" : "");
    }

    static void PrintFolders(IFolders folders, string indent)
    {
        foreach (IFolder folder in folders)
        {
            Console.WriteLine("{0}Folder: {1} ({2} items)", indent, folder.Name, folder.ItemCount);
            foreach (IMessage message in folder.Messages)
            {
                Console.WriteLine("{0}  Message{1}", indent, message.MarkedRead ? "" : " (unread)");
                foreach (string line in message.Mime.Split('\n'))
                {
                    if (line.Contains("filename="))
                        Console.WriteLine("{0}    Attachment: {1}", indent, line.Trim());
                    else if (line.StartsWith("From:") || line.StartsWith("To:") || line.StartsWith("Cc:") || line.StartsWith("Subject:") || line.StartsWith("Date:"))
                        Console.WriteLine("{0}    {1}", indent, line.Trim());
                }
            }
            PrintFolders(folder.Folders, indent + "  ");
        }
    }

    static string[] ToArray(System.Collections.Specialized.StringCollection items)
    {
        string[] array = new string[items.Count];
        items.CopyTo(array, 0);
        return array;
    }
}
