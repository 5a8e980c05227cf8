/*
 * Exercises the observer profile store with real JSON files in the configured observers folder.
 * Each test saves uniquely named profiles through SaveProfile, which serializes an encrypted copy
 * the way the observer service sends it. The tests then check storage, loading, remote filtering
 * or renaming. Every test deletes its profiles in a finally block, so a failing assertion leaves
 * no files behind.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Observer.Managers.Tests
{
    public class ObserverManagerTests
    {
        private readonly ObserverManager manager = new ObserverManager();

        /// <summary>
        /// Saves a profile as the observer service sends it: a copy with its data source encrypted.
        /// </summary>
        private string SaveProfile(bool IsRemote)
        {
            // The "N" format writes the GUID as 32 hex digits without dashes, which keeps names
            // unique across tests and free of path characters.
            string name = "test-" + Guid.NewGuid().ToString("N");
            var profile = new ObserverConfiguration { EquipmentId = 7, IsRemote = IsRemote, DataSourceConfiguration = "<Tcp><Port>5100</Port></Tcp>" };
            var toSave = profile.ToSave();
            // The copy returned by ToSave is encrypted, not profile itself, and the copy is what
            // gets serialized.
            toSave.Encrypt();
            manager.UpdateConfiguration(name, JsonConvert.SerializeObject(toSave));
            return name;
        }

        [Fact]
        public void ProfileIsStoredEncryptedAndLoadsBackDecrypted()
        {
            string name = SaveProfile(false);
            try
            {
                string stored = File.ReadAllText(Path.Combine(TariscopeSettings.Configurations.ObserversConfigPath, name + ".json"));
                // The port 5100 inside the data source must not appear in plain text in the stored
                // file.
                Assert.DoesNotContain("5100", stored);

                var loaded = manager.GetConfiguration(name);

                Assert.Equal(7, loaded.EquipmentId);
                // Reading the profile back yields the data source in its original, decrypted form.
                Assert.Equal("<Tcp><Port>5100</Port></Tcp>", loaded.DataSourceConfiguration);
            }
            finally
            {
                manager.DeleteConfiguration(name);
            }
        }

        [Fact]
        public void OnlyRemoteProfilesAreHandedOut()
        {
            string local = SaveProfile(false);
            string remote = SaveProfile(true);
            try
            {
                // A local profile yields an empty string rather than an error, while a remote one
                // yields JSON carrying its equipment id.
                Assert.Equal(string.Empty, manager.GetRemoteConfiguration(local));
                Assert.Contains("\"EquipmentId\":7", manager.GetRemoteConfiguration(remote));
            }
            finally
            {
                manager.DeleteConfiguration(local);
                manager.DeleteConfiguration(remote);
            }
        }

        [Fact]
        public void RenameRefusesToOverwriteAndNamesCannotLeaveTheFolder()
        {
            string first = SaveProfile(false);
            string second = SaveProfile(false);
            try
            {
                // Renaming onto a name that already exists returns false, and a name starting with
                // "../" is rejected with ArgumentException.
                Assert.False(manager.RenameConfiguration(first, second));
                Assert.Throws<ArgumentException>(() => manager.GetConfiguration("../" + first));
            }
            finally
            {
                manager.DeleteConfiguration(first);
                manager.DeleteConfiguration(second);
            }
        }
    }
}
