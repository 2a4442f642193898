/*
 * Tests clsConfigFile against a temp file that is unique to each test instance. A new file gets a
 * GUID machine ID and is stored encrypted with clsEncryption. Values survive WriteConfig and a
 * re-read. Text that does not decrypt leaves the defaults in memory.
 */
using System;
using System.IO;
using DaltaRex;
using Xunit;

namespace DaltaRex.Tests
{
    public class ConfigFileTests : IDisposable
    {
        private readonly string file = Path.Combine(Path.GetTempPath(), "daltarex-" + Guid.NewGuid().ToString("N") + ".cfg");

        [Fact]
        public void ANewFileIsWrittenEncryptedAndReadBack()
        {
            string machineID = new clsConfigFile(file).strMachineID;

            Assert.True(Guid.TryParse(machineID, out _));
            Assert.DoesNotContain("MachineID", File.ReadAllText(file));
            Assert.Contains(machineID, new clsEncryption().DecryptData(File.ReadAllText(file)));
            var again = new clsConfigFile(file);
            Assert.Equal(machineID, again.strMachineID);
            Assert.Equal(0, again.intNumberSamples);

            again.intNumberSamples = 7;
            again.WriteConfig();
            Assert.Equal(7, new clsConfigFile(file).intNumberSamples);
        }

        [Fact]
        public void ACorruptFileDoesNotThrow()
        {
            File.WriteAllText(file, "not encrypted at all");
            var config = new clsConfigFile(file);
            config.intNumberSamples = 3;
            Assert.Equal(3, config.intNumberSamples);
            Assert.Equal("", config.strMachineID);
            config.WriteConfig();
            // WriteConfig is expected to leave a file it could not read as it was, not to replace
            // it with the new value.
            Assert.Equal("not encrypted at all", File.ReadAllText(file));
        }

        public void Dispose()
        {
            File.Delete(file);
        }
    }
}
