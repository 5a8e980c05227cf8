using System;
using System.IO;
using FlowCollector.Applets;
using IPCollector;
using QuataRo.FlowCollector.Management.Applets;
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
                a.Show("NETFLOWCONFIG:standalone");
                applet.txtPort.Text = "2055,9995";
                applet.txtLogsFolder.Text = logs;
                applet.txtMaxLogSize.Text = "4096";

                Assert.True(a.ToolbarPressed("Save"));
            }

            // The collector service reads <common data>/QuataRo/NetFlowCollector/<profile>.xml.
            string collectorFile = FlowCollectorConfig.GetConfigurationFileName("standalone");
            FlowCollectorConfig read = Serializer.FromXmlFile(new FlowCollectorConfig(), collectorFile);
            Assert.Equal("2055,9995", read.Ports);
            Assert.Equal(logs, read.TextLogPath);
            Assert.Equal(4096L * 1048576L, read.MaxBinFileSize);
            Assert.Equal(AggregatorType.CustomDatabase, read.AggregateType);
        }

        [Fact]
        public void ReadStandaloneAggregatorConfig_FallsBackToDefaultsWhenTheFileIsBroken()
        {
            File.WriteAllText(ConfigurationController.Filename, "<not xml");
            FlowCollectorConfig cfg = ConfigurationController.ReadConfiguration();
            Assert.False(string.IsNullOrEmpty(cfg.AggregatorSpecialOptions));
            Assert.NotNull(ConfigurationController.ReadStandaloneAggregatorConfig());
        }
    }
}
