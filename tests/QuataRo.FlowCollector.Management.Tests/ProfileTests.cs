/*
 * Checks that the profile and storage applets write and read the settings file named by
 * ConfigurationController.Filename. xUnit gives each test a fresh instance. The constructor copies
 * any existing file aside, and Dispose copies it back, or deletes the file if none existed, so
 * each test may overwrite it. The ConfigurationFile collection keeps these tests from running in
 * parallel with other tests in that collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using FlowCollector.Aggregator.Standalone;
using FlowCollector.Applets;
using IPCollector;
using QuataRo.FlowCollector.Management.Applets;
using QuataRo.FlowCollector.Protocols;
using QuataRo.Shared.Extensions;
using Xunit;

namespace QuataRo.FlowCollector.Management.Tests
{
    /// <summary>The profile applet writes the settings file the collector service reads.</summary>
    [Collection("ConfigurationFile")]
    public class ProfileTests : IDisposable
    {
        private readonly string backup;

        public ProfileTests()
        {
            // The folder must exist before the tests write the file into it.
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigurationController.Filename));
            if (File.Exists(ConfigurationController.Filename))
            {
                backup = ConfigurationController.Filename + ".testbackup";
                File.Copy(ConfigurationController.Filename, backup, true);
            }
        }

        public void Dispose()
        {
            if (backup != null)
                File.Copy(backup, ConfigurationController.Filename, true);
            else
                File.Delete(ConfigurationController.Filename);
        }

        [Fact]
        public void Save_WritesTheProfileTheCollectorReads()
        {
            string logs = Path.Combine(Path.GetTempPath(), "fc-logs-" + Guid.NewGuid().ToString("N"));
            using (var applet = new IPCollectorEdit())
            {
                IManagementApplet a = applet;
                a.Init(new FakeHost());
                // Init with a FakeHost and Show with the profile key come before the text boxes
                // are filled and Save is pressed.
                a.Show("NETFLOWCONFIG:standalone");
                applet.txtPort.Text = "2055,9995";
                applet.txtLogsFolder.Text = logs;
                applet.txtMaxLogSize.Text = "4096";

                Assert.True(a.ToolbarPressed("Save"));
            }

            // The collector service reads <common data>/QuataRo/NetFlowCollector/<profile>.xml.
            string collectorFile = FlowCollectorConfig.GetConfigurationFileName("standalone");
            // Read back from the standalone profile's file after the applet has been disposed.
            FlowCollectorConfig read = Serializer.FromXmlFile(new FlowCollectorConfig(), collectorFile);
            Assert.Equal("2055,9995", read.Ports);
            Assert.Equal(logs, read.TextLogPath);
            // The log size box is in megabytes: 4096 × 1,048,576 = 4,294,967,296 bytes in
            // MaxBinFileSize.
            Assert.Equal(4096L * 1048576L, read.MaxBinFileSize);
            // Saving from this applet is expected to select the CustomDatabase aggregator.
            Assert.Equal(AggregatorType.CustomDatabase, read.AggregateType);
        }

        [Fact]
        public void StorageApplet_LoadsAProfileWhosePresetTemplateFileIsGone()
        {
            // Preset 99 was a template file in the templates folder that no longer exists.
            var aggCfg = new StandaloneAggregatorConfiguration();
            // Preset 99 points at no template, so loading must go on without it rather than fail.
            aggCfg.Storage.PresetType = 99;
            aggCfg.Storage.Fields = new List<int> { (int)TemplateType.IPV4_SRC_ADDR, (int)TemplateType.L4_DST_PORT };
            ConfigurationController.SaveConfiguration(new FlowCollectorConfig { AggregatorSpecialOptions = aggCfg.ToXml() });

            using (var applet = new StorageEdit())
            {
                IManagementApplet a = applet;
                a.Init(new FakeHost());
                // Refresh reads the saved configuration; the preset box is expected at index 0,
                // and the fields saved in Storage.Fields must stay selected in their saved order.
                Assert.True(a.ToolbarPressed("Refresh"));

                BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
                Assert.Equal(0, ((ComboBox)typeof(StorageEdit).GetField("cbFieldsSet", flags).GetValue(applet)).SelectedIndex);
                Assert.Equal(new List<TemplateType> { TemplateType.IPV4_SRC_ADDR, TemplateType.L4_DST_PORT }, (List<TemplateType>)typeof(StorageEdit).GetField("_selectedFields", flags).GetValue(applet));
            }
        }

        [Fact]
        public void ReadStandaloneAggregatorConfig_FallsBackToDefaultsWhenTheFileIsBroken()
        {
            // With invalid XML in the file, ReadConfiguration must still return a configuration
            // with aggregator options, and ReadStandaloneAggregatorConfig must return an object.
            File.WriteAllText(ConfigurationController.Filename, "<not xml");
            FlowCollectorConfig cfg = ConfigurationController.ReadConfiguration();
            Assert.False(string.IsNullOrEmpty(cfg.AggregatorSpecialOptions));
            Assert.NotNull(ConfigurationController.ReadStandaloneAggregatorConfig());
        }
    }
}
