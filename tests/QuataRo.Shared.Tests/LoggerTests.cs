/*
 * Tests the process-wide Logger. Configure sets its folder, file name and level; the static
 * methods write only entries at or above that level to the named .log file and raise EventAdded
 * for each entry written. A file already past 100 MiB is renamed to Name_*.log before the next
 * entry is written.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;

// The Logger is one instance per process, so its tests must not run beside each other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Outside QuataRo.Shared: there the name Logger would mean the QuataRo.Shared.Logger namespace.
namespace SharedLibraryTests
{
  public class LoggerTests : IDisposable
  {
    /// <summary>
    /// Each test instance gets its own folder, and Dispose deletes it together with its contents.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "qs-log-" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
      Directory.Delete(folder, true);
    }

    [Fact]
    public void WritesOnlyLevelsUpToTheConfiguredOne()
    {
      Logger.Configure(folder, "App", LogLevels.Warning);
      var events = new List<string>();
      Logger.EventAddedHandler handler = (level, text) => events.Add(level + ":" + text);
      Logger.Instance.EventAdded += handler;
      bool built = false;
      try
      {
        Logger.Error("disk {0} failed", 2);
        Logger.Warning("w");
        Logger.Debug("hidden");
        // The lambda overload is not run when its level is filtered out, which the built flag
        // proves.
        Logger.Debug(() => { built = true; return "lazy"; });
      }
      finally
      {
        // Unsubscribing in finally keeps this handler off the shared instance for later tests.
        Logger.Instance.EventAdded -= handler;
      }

      string text = File.ReadAllText(Path.Combine(folder, "App.log"));
      Assert.Contains("disk 2 failed", text);
      Assert.Contains(" - w", text);
      Assert.DoesNotContain("hidden", text);
      Assert.False(built);
      Assert.Equal(new[] { "Error:disk 2 failed", "Warning:w" }, events);
      Assert.Equal(LogLevels.Warning, Logger.Instance.Loglevel);
    }

    [Fact]
    public void RotatesTheFileOnce100MiBArePassed()
    {
      Logger.Configure(folder, "Rot", LogLevels.FULL);
      string log = Path.Combine(folder, "Rot.log");
      using (var fs = new FileStream(log, FileMode.Create))
        fs.SetLength(104857601L);

      QuataRo.Shared.Logger.Logger.Info("after rotation");

      // The new file holds only this entry; the text after " - " is its message.
      Assert.Equal("after rotation", File.ReadAllText(log).Split(" - ")[1].TrimEnd());
      string rotated = Directory.GetFiles(folder, "Rot_*.log").Single();
      Assert.Equal(104857601L, new FileInfo(rotated).Length);
    }
  }
}
