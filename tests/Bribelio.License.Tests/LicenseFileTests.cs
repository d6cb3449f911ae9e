using System;
using System.Collections.Generic;
using System.IO;
using Bribelio.License;
using Xunit;

namespace Bribelio.License.Tests
{
    /// <summary>
    /// Licence files written and read back through the commands, with their checksum. The files
    /// name a made-up product and machine that no program checks for, live in a temporary folder
    /// and are deleted after each test.
    /// </summary>
    public class LicenseFileTests : IDisposable
    {
        private readonly string m_folder;

        public LicenseFileTests()
        {
            WpfMessageBoxStandIn.Install();
            // The GUID in the folder name keeps separate test instances apart.
            m_folder = Path.Combine(Path.GetTempPath(), "LicenseFileTests_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(m_folder);
        }

        public void Dispose()
        {
            Directory.Delete(m_folder, true);
        }

        /// <summary>
        /// One product with one feature of value 12, marked to be added to the file. The tamper
        /// test edits that value and the machine id.
        /// </summary>
        private static LicenseSettings NewSettings()
        {
            LicenseSettings settings = new LicenseSettings();
            settings.MachineId = "TEST-MACHINE-0000";
            settings.CustomerName = "Test Customer";
            settings.WorkOrderNumber = "WO-1";
            settings.ExpirationDate = new DateTime(2031, 5, 17);

            Product product = new Product();
            product.ProductName = "TestProduct";
            product.ProductVersion = "1.0";
            product.SoftwareVersion = "2";
            product.RunTime = "0";
            product.AddToLicenseFile = true;
            Feature feature = new Feature();
            feature.FeatureName = "Instruments";
            feature.MemoryIndexLocation = 7;
            feature.Value = 12;
            product.Features.Add(feature);
            settings.AddProduct(product);
            return settings;
        }

        private string Write(LicenseSettings settings, string fileName)
        {
            string path = Path.Combine(m_folder, fileName);
            settings.LicenseFileToWrite = path;
            // Execute returns error strings; the helper fails the test on any of them, then
            // confirms the file exists.
            List<string> errors = settings.WriteLicenseCommand.Execute();
            Assert.Empty(errors);
            Assert.True(File.Exists(path));
            return path;
        }

        private static List<string> Read(LicenseSettings settings, string path)
        {
            settings.LicenseFileToRead = path;
            // Returns the read errors unchecked so each test can assert on them.
            return settings.ReadLicenseCommand.Execute(false, true);
        }

        [Fact]
        public void WrittenFileReadsBackWithItsValues()
        {
            string path = Write(NewSettings(), "test.lic");

            LicenseSettings read = new LicenseSettings();
            Assert.Empty(Read(read, path));
            Assert.True(read.ValidLicenseFileRead);
            Assert.Equal("TEST-MACHINE-0000", read.MachineId);
            Assert.Equal("Test Customer", read.CustomerName);
            // Compares only the date part.
            Assert.Equal(new DateTime(2031, 5, 17), read.ExpirationDate.Date);
            Assert.Equal(1, read.Products.Count());
            foreach (Product product in read.Products)
            {
                Assert.Equal("TestProduct", product.ProductName);
                Assert.Equal(12, product.Features[0].Value);
            }
        }

        [Fact]
        public void NeverExpiringLicenceReadsBackWithoutExpiry()
        {
            LicenseSettings settings = NewSettings();
            // With expiry switched off, the flag has to survive the round trip.
            settings.ExpirationDateEnabled = false;
            string path = Write(settings, "never.lic");

            LicenseSettings read = new LicenseSettings();
            Assert.Empty(Read(read, path));
            Assert.True(read.ValidLicenseFileRead);
            Assert.False(read.ExpirationDateEnabled);
        }

        [Theory]
        [InlineData("<Value>12</Value>", "<Value>99</Value>")]
        [InlineData("TEST-MACHINE-0000", "TEST-MACHINE-0001")]
        public void TamperedCopyIsRefused(string original, string tampered)
        {
            string path = Write(NewSettings(), "test.lic");
            string copy = Path.Combine(m_folder, "tampered.lic");
            string text = File.ReadAllText(path);
            // The original text must contain the string first, so a replace that matched nothing
            // cannot pass as tampering.
            Assert.Contains(original, text);
            File.WriteAllText(copy, text.Replace(original, tampered));

            LicenseSettings read = new LicenseSettings();
            List<string> errors = Read(read, copy);
            // Exactly one error, the checksum mismatch, and the settings are not marked valid.
            Assert.Single(errors);
            Assert.Contains("Checksum keys mismatch", errors[0]);
            Assert.False(read.ValidLicenseFileRead);
        }

        [Fact]
        public void EmptyPathsAreReportedNotThrown()
        {
            LicenseSettings settings = NewSettings();
            // NewSettings sets no LicenseFileToWrite, so the write reports an empty path. The read
            // is given an explicitly empty one.
            Assert.Contains("file path is empty", settings.WriteLicenseCommand.Execute()[0]);
            Assert.Contains("file path is empty", Read(new LicenseSettings(), string.Empty)[0]);
        }
    }
}
