// Stand-in for the mail client (mailclient.exe), another program that is not in this repository.
// It shows that it started and with which arguments (window title, standard output and
// mailclient.log beside it), and keeps running until its window is closed.
using System;
using System.IO;
using System.Windows.Forms;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        string line = "mailclient stand-in started with arguments: " + string.Join(" ", args);
        Console.WriteLine(line);
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mailclient.log"), line + Environment.NewLine);
        Application.Run(new Form { Text = line });
    }
}
