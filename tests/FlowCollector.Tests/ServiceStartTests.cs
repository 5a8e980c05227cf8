/*
 * Starts the collector service class for a throwaway profile and checks two paths through it.
 * WriteProfile takes a free port, writes a configuration file with empty storage options under a
 * random profile name, and returns that name; each test deletes the file and the profile's log.
 * The first test starts the service with no licence and checks the refusal and the stop through
 * the logger's events. The second drives the service's non-public handlers by reflection to check
 * that a settings refresh replaces the aggregator.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using FlowCollector.Aggregator;
using IPCollector;
using QuataRo.Shared.Extensions;
using Xunit;

namespace FlowCollector.Tests
{
    public class ServiceStartTests
    {
        // A new profile that listens on a free UDP port, with the aggregator options as the
        // service writes them for a new profile.
        private static string WriteProfile(out int port, out string configFile)
        {
            // Port 0 on any address lets the system choose; the probe is closed before the profile
            // is written so the service can bind that port.
            using (var probe = new UdpClient(new IPEndPoint(IPAddress.Any, 0)))
                port = ((IPEndPoint)probe.Client.LocalEndPoint).Port;
            string profile = "test" + Guid.NewGuid().ToString("N");
            configFile = FlowCollectorConfig.GetConfigurationFileName(profile);
            // The log folder must exist before the service writes the profile's log.
            PathHelpers.EnsurePathExists(FlowCollectorConfig.LogPath);
            var options = new FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration { Storage = new QuataRo.FlowCollector.Storage.StorageProperties() };
            new FlowCollectorConfig { Ports = port.ToString(), AggregatorSpecialOptions = options.ToXml() }.ToXmlFile(configFile);
            return profile;
        }

        [Fact]
        public void StartWithoutALicenceKeyStopsTheServiceAndLogsWhy()
        {
            string profile = WriteProfile(out int port, out string configFile);

            var events = new List<KeyValuePair<LogLevels, string>>();
            // Events may be added from other threads, so the list is locked both when it is
            // written and when it is read.
            Logger.EventAddedHandler handler = (level, text) => { lock (events) events.Add(new KeyValuePair<LogLevels, string>(level, text)); };
            Logger.Instance.EventAdded += handler;
            var service = new tsCollector(profile);
            try
            {
                // As Program.Main starts the "debug" profile.
                service.Start();

                Assert.True(service.FlowsStorageInstance.IsCollectorTerminated);
                lock (events)
                {
                    // started must come before refused. InRange with 0 and refused − 1 fails if
                    // either message is missing (index -1) or if the start is logged after the
                    // refusal. The stop message is then looked for from the refusal onward.
                    int started = events.FindIndex(e => e.Value == Messages.CollectorStarted);
                    int refused = events.FindIndex(e => e.Key == LogLevels.Error && e.Value.StartsWith("LOCATION: Service start") && e.Value.Contains("FlowCollectorLicenseController"));
                    Assert.InRange(started, 0, refused - 1);
                    Assert.Contains(events.GetRange(refused, events.Count - refused), e => e.Value == Messages.ServiceStopped);
                }
                // The collector's port was given back when the service stopped.
                using (new UdpClient(new IPEndPoint(IPAddress.Any, port))) { }
            }
            finally
            {
                Logger.Instance.EventAdded -= handler;
                File.Delete(configFile);
                File.Delete(Path.Combine(FlowCollectorConfig.LogPath, profile + ".log"));
            }
        }

        [Fact]
        public void SettingsRefreshReplacesTheRunningAggregatorWithAStartedOne()
        {
            string profile = WriteProfile(out _, out string configFile);

            var service = new tsCollector(profile);
            // Private members are reached by reflection: field reads a non-public instance field,
            // and call invokes a non-public instance method.
            Func<string, object> field = name => typeof(tsCollector).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(service);
            Action<string, object[]> call = (name, args) => typeof(tsCollector).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(service, args);
            // ApplicationConfigPath is pointed at the log folder before any handler runs.
            typeof(tsCollector).GetField("ApplicationConfigPath", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(service, FlowCollectorConfig.LogPath);
            try
            {
                // Resumed, then sent the service command that applies changed settings.
                call("OnContinue", new object[0]);
                var running = (IFlowAggregator)field("AggregatorInstance");
                Assert.True(running.IsRunning());

                call("OnCustomCommand", new object[] { 129 });

                // After the command, AggregatorInstance must hold a different object, with the old
                // aggregator stopped and the new one running.
                var refreshed = (IFlowAggregator)field("AggregatorInstance");
                Assert.NotSame(running, refreshed);
                Assert.False(running.IsRunning());
                Assert.True(refreshed.IsRunning());
            }
            finally
            {
                // OnStop runs in finally so whatever OnContinue started is stopped even when an
                // assertion fails.
                call("OnStop", new object[0]);
                File.Delete(configFile);
                File.Delete(Path.Combine(FlowCollectorConfig.LogPath, profile + ".log"));
            }
        }
    }
}
