using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using DaltaRex;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DaltaRex.Tests
{
    /// <summary>
    /// TaltevanMail driven as CyreVan drives it, against the update server stand-in on 127.0.0.1.
    /// </summary>
    public class UpdateCheckTests : IDisposable
    {
        private readonly string root = Path.Combine(Path.GetTempPath(), "daltarex-" + Guid.NewGuid().ToString("N"));
        private readonly string served, install, updates;
        // Not the default port, which CyreVan's tests use; above 32767, as any port may be.
        private const int port = 38201;
        private global::UpdateServer.UpdateServer server;
        private readonly DateTime fileDate = new DateTime(2026, 1, 2, 3, 4, 5);

        public UpdateCheckTests()
        {
            served = Directory.CreateDirectory(Path.Combine(root, "served")).FullName;
            install = Directory.CreateDirectory(Path.Combine(root, "install")).FullName;
            updates = Path.Combine(install, "softwareupdate");
            Directory.CreateDirectory(updates);
        }

        private void Serve(string name, string text, DateTime date)
        {
            string file = Path.Combine(served, name);
            File.WriteAllText(file, text);
            // The server lists and sends the write time as the file date, so tests set it to
            // control what counts as changed.
            File.SetLastWriteTime(file, date);
        }

        private void StartServer(global::UpdateServer.UpdateServer updateServer = null)
        {
            server = updateServer ?? new global::UpdateServer.UpdateServer(served, install, port);
            // Serve blocks while it accepts connections, so it runs on a background thread that
            // does not keep the process alive; Stop ends it by making AcceptSocket throw.
            new Thread(server.Serve) { IsBackground = true }.Start();
        }

        private List<string> Check(string address = "127.0.0.1")
        {
            var steps = new List<string>();
            var mail = new TaltevanMail();
            mail.Status += (sender, e) => steps.Add(e.Detail);
            mail.TaltevanSettings.ServerAddress = address;
            mail.TaltevanSettings.ServerPort = port;
            mail.TaltevanSettings.DataTimeout = 5000;
            mail.TaltevanSettings.ClientVersion = "1.0.001";
            string pk = Path.Combine(install, "pk.smd");
            // The server stores its public key in pk.smd encrypted with clsEncryption, so it is
            // decrypted here back to the key XML; with no file the key is null.
            mail.MSPublicKey = File.Exists(pk) ? new clsEncryption().DecryptData(File.ReadAllText(pk)) : null;
            mail.CheckForSoftwareUpdate(updates + Path.DirectorySeparatorChar);
            return steps;
        }

        private static string Last(List<string> steps)
        {
            return steps[steps.Count - 1];
        }

        private string[] Downloaded()
        {
            // Only .txt names are listed, so Update.cfg in the same folder is not counted as a
            // download.
            return Array.ConvertAll(Directory.GetFiles(updates, "*.txt"), Path.GetFileName);
        }

        [Fact]
        public void FirstCheckDownloadsEveryFileWithItsDateAndListsThem()
        {
            Serve("a.txt", "first", fileDate);
            Serve("b.txt", "second", fileDate.AddDays(1));
            StartServer();

            List<string> steps = Check();

            Assert.Equal("Done", Last(steps));
            Assert.Contains("Checking for Updates", steps);
            Assert.Equal("first", File.ReadAllText(Path.Combine(updates, "a.txt")));
            Assert.Equal(fileDate.AddDays(1), File.GetLastWriteTime(Path.Combine(updates, "b.txt")));
            string config = File.ReadAllText(Path.Combine(updates, "Update.cfg"));
            Assert.Contains("<FileName>a.txt</FileName>", config);
            Assert.Contains("<FileName>b.txt</FileName>", config);
        }

        [Fact]
        public void LaterChecksDownloadOnlyWhatChanged()
        {
            Serve("a.txt", "first", fileDate);
            Serve("b.txt", "second", fileDate);
            StartServer();
            Check();
            // Removing the downloads shows that the next check decides from Update.cfg, not from
            // which files are present: with unchanged dates nothing is fetched again.
            foreach (string file in Directory.GetFiles(updates, "*.txt"))
                File.Delete(file);

            Assert.Equal("Done", Last(Check()));
            Assert.Empty(Downloaded());

            // Only b.txt gets a later date, one hour on, so only it is expected on the third
            // check.
            Serve("b.txt", "second, changed", fileDate.AddHours(1));
            Check();
            Assert.Equal(new[] { "b.txt" }, Downloaded());
            Assert.Equal("second, changed", File.ReadAllText(Path.Combine(updates, "b.txt")));
        }

        [Fact]
        public void UpdateCfgWrittenUnderOneCultureIsReadUnderAnother()
        {
            Serve("a.txt", "first", fileDate.AddDays(18)); // a day that is no month
            StartServer();
            try
            {
                // The culture setting is process-wide, which is why the finally resets it. The
                // first check writes Update.cfg with German day-first dates, and the second check,
                // under US month-first dates, must still read the same file date and fetch
                // nothing.
                CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("de-DE");
                Check();
                File.Delete(Path.Combine(updates, "a.txt"));
                CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("en-US");
                Assert.Equal("Done", Last(Check()));
                Assert.Empty(Downloaded());
            }
            finally
            {
                CultureInfo.DefaultThreadCurrentCulture = null;
            }
        }

        [Theory]
        [InlineData("127.0.0.1")]
        [InlineData("")]
        public void NoServerOrNoAddressEndsWithError(string address)
        {
            // Constructing the server writes pk.smd so the client has a key, and stopping it at
            // once leaves nothing listening on the port.
            new global::UpdateServer.UpdateServer(served, install, port).Stop();
            Assert.Equal("Error", Last(Check(address)));
        }

        private class ServerOfABadName : global::UpdateServer.UpdateServer
        {
            public ServerOfABadName(string served, string install, int port) : base(served, install, port) { }

            protected override string Answer(string requestXml)
            {
                // Turns a.txt in the file list into a name one level up, so the client is told to
                // write outside softwareupdate.
                return base.Answer(requestXml).Replace("<FileName>a.txt</FileName>", "<FileName>../a.txt</FileName>");
            }
        }

        [Fact]
        public void AFileNameThatLeavesTheUpdateFolderIsRefused()
        {
            Serve("a.txt", "first", fileDate);
            StartServer(new ServerOfABadName(served, install, port));

            Assert.Equal("Error", Last(Check()));
            // install is the parent of softwareupdate, where ../a.txt would land.
            Assert.False(File.Exists(Path.Combine(install, "a.txt")));
        }

        public void Dispose()
        {
            if (server != null)
                server.Stop();
            Directory.Delete(root, true);
        }
    }
}
