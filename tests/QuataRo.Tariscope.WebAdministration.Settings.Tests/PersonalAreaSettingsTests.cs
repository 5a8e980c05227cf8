/*
 * Checks that personal area settings survive a round trip through a JSON file: secrets are
 * encrypted in a copy before saving and decrypted after loading. A file that does not exist still
 * loads an object. Each test uses a fresh GUID file name in the temp folder.
 */
using System;
using System.IO;
using QuataRo.Tariscope.WebAdministration.Settings.Models;
using QuataRo.Tariscope.WebAdministration.Share;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Settings.Tests
{
    public class PersonalAreaSettingsTests
    {
        [Fact]
        public void SettingsAreSavedWithSecretsEncryptedAndLoadBack()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".json");
            var settings = new PersonalAreaSettings { CompanyName = "Hotel", ADPassword = "s3cret-word", PayPalClientSecret = "pp-secret" };

            try
            {
                // As the settings page does: a copy is encrypted and saved, the instance in use stays plain.
                var toSave = settings.ToSave();
                // Encrypt runs on the copy from ToSave, so the instance still in use keeps its
                // plain values, as the first assertion below shows.
                toSave.Encrypt();
                path.Save(toSave);

                Assert.Equal("s3cret-word", settings.ADPassword);
                string stored = File.ReadAllText(path);
                Assert.DoesNotContain("s3cret-word", stored);
                Assert.DoesNotContain("pp-secret", stored);

                var loaded = ConfigurationLoader.Load<PersonalAreaSettings>(path);
                // Load returns the values as they were stored, so Decrypt must run before the
                // secrets can be compared as plain text.
                loaded.Decrypt();

                Assert.Equal("Hotel", loaded.CompanyName);
                Assert.Equal("s3cret-word", loaded.ADPassword);
                Assert.Equal("pp-secret", loaded.PayPalClientSecret);
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void MissingFileLoadsDefaults()
        {
            var loaded = ConfigurationLoader.Load<PersonalAreaSettings>(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".json"));

            Assert.NotNull(loaded);
        }
    }
}
