/*
 * Checks that Move and Backup report failures through their events instead of throwing. Move is
 * given a folder that does not exist, and Backup a server that cannot be reached. Each test first
 * sets the shared static connection string.
 */
using System;
using System.IO;
using System.Threading;
using QuataRo.Tariscope.WebAdministration.Database.Management;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

public class DatabaseManagementTests
{
    [Fact]
    public void Move_ToAMissingFolder_ReportsWrongDestinationWithoutTouchingTheServer()
    {
        // With no connection string, this test can pass only if Move rejects the folder before
        // using any connection.
        TariscopeSettings.Connection.ConnectionString = null;
        var move = new Move();
        MoveEventArg wrong = null, error = null;
        move.MoveWrongDestination += (s, e) => wrong = e;
        move.MoveError += (s, e) => error = e;

        move.StartMove("Tariscope", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")));

        Assert.NotNull(wrong);
        // The wrong-destination event carries false as its boolean info.
        Assert.False(wrong.GetBooleanInfo());
        Assert.Null(error);
    }

    [Fact]
    public void Backup_WhenTheServerCannotBeReached_ReportsTheErrorThroughItsEvent()
    {
        // Port 1 on loopback with a 2-second connect timeout makes the connection fail quickly.
        TariscopeSettings.Connection.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Tariscope;Connect Timeout=2;Encrypt=False";
        var backup = new Backup();
        // A missing folder is rejected as save location, while the existing temp folder is
        // accepted.
        Assert.False(backup.SetSaveLocation(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))));
        Assert.True(backup.SetSaveLocation(Path.GetTempPath()));
        var done = new ManualResetEventSlim();
        string error = null;
        bool completed = false;
        backup.BackupError += (s, e) => { error = e.GetStringInfo(); done.Set(); };
        backup.BackupCompleted += (s, e) => { completed = true; done.Set(); };

        backup.CreateFullBackup();

        // Whichever event fires sets done; the wait is limited to 60 s.
        Assert.True(done.Wait(TimeSpan.FromSeconds(60)));
        Assert.False(completed);
        Assert.False(string.IsNullOrEmpty(error));
    }
}
