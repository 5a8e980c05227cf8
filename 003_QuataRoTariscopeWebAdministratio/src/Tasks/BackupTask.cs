/*
 * Backs up the SQL Server database named in the connection string's Initial Catalog to a file
 * built from the job's path and name templates. The backup is full when the job action is
 * FullBackup and differential otherwise. Afterwards it records the backup in the Backups table and
 * stores the time in the LASTBACKUP property. Start and Stop follow the shared task lifecycle,
 * except that Stop sends its "stopping" message after State has already become Stop.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.IO;
using System.Threading;


namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class BackupTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }

        public TariscopeTaskState State { get; set; }

        public QuataRo.Tariscope.DAL.Job CurrentTask { get; set; }

        public CancellationTokenSource TokenSource { get; set; }        
        
        #region Interface implementation

        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        /// <summary>
        /// Sets MainService property value
        /// </summary>
        /// <param name="MainService">Main schduler service object <see cref="ISchedulerService"/></param>
        public void SetMainService(ISchedulerService MainService)
        {
            this.MainService = MainService;
        }

        /// <summary>
        /// Stats new task thread
        /// </summary>
        public void Start()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("running"));
            State = TariscopeTaskState.Running;

            /// create cancellation token source
            TokenSource = new CancellationTokenSource();

            /// execute action in thread. pass cancellation token
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);

            State = TariscopeTaskState.Run;

        }

        /// <summary>
        /// Stops running thread
        /// </summary>
        public void Stop()
        {            
            State = TariscopeTaskState.Stopping;
            if (TokenSource != null)
            {
                TokenSource.Cancel();
            }
            State = TariscopeTaskState.Stop;
            OnMessage?.Invoke(this, new TaskMessageEventArgs("stopping"));            
        }
        #endregion

        /// <summary>
        /// The thread pool calls this async void method, which returns to the pool at the first
        /// await and finishes asynchronously. Every failure is therefore handled by the try block
        /// inside it.
        /// </summary>
        private async void TaskThreadMethod(object state)
        {            
            try
            {
                var ct = (CancellationToken)state;
                ct.ThrowIfCancellationRequested(); 

                // Task code here
                using SqlConnection cn = MSSQL.GetNewConnection(MainService.ConnectionString);
                // The backed-up database is the one the service connects to. For example,
                // "Server=db;Initial Catalog=Tariscope" backs up Tariscope.
                SqlConnectionStringBuilder stringBuilder = new SqlConnectionStringBuilder(MainService.ConnectionString);
                string InitialCatalog = stringBuilder.InitialCatalog;

                string PathToBackup = PathHelper.ProcessTemplate(CurrentTask.FilePath, false, "");

                string FilePath = Path.Combine(PathToBackup, PathHelper.ProcessTemplate(CurrentTask.Filename, true, ""));

                if (!Directory.Exists(PathToBackup))
                {
                    Directory.CreateDirectory(PathToBackup);
                }

                // An existing file is deleted because SQL Server's default is to append a new
                // backup set to existing media. Deleting it makes each file hold only this run's
                // backup.
                if (File.Exists(FilePath))
                {
                    File.Delete(FilePath);
                }
                ct.ThrowIfCancellationRequested();
                // FullBackup adds no clause, and every other action adds WITH DIFFERENTIAL. The
                // database name and path go in as parameters, since BACKUP accepts variables for
                // both.
                using (SqlCommand cmd = new SqlCommand($"BACKUP DATABASE @database TO DISK=@path {(CurrentTask.Action == ActionTypeEnum.FullBackup ? "" : "WITH DIFFERENTIAL")}", cn))
                {                    
                    cmd.Parameters.AddWithValue("@database", InitialCatalog);
                    cmd.Parameters.AddWithValue("@path", FilePath);
                    // A timeout of 0 means no limit, so a long backup is not cut off by the
                    // default command timeout.
                    cmd.CommandTimeout = 0;
                    // Passing the token lets a Stop issued during the backup also request
                    // cancellation of the running command.
                    await cmd.ExecuteNonQueryAsync(ct);
                }

                // The type stored is 0 for a full backup and 1 otherwise, matching the clause
                // chosen above. This row is written only after the BACKUP command has completed.
                Backups.Instance(cn).Add(DateTime.Now, CurrentTask.Action == ActionTypeEnum.FullBackup ? 0 : 1, "Auto", FilePath, 0);
                // The value is DateTime.Now.ToString(), so its text format follows the current
                // culture.
                QuataRo.Tariscope.DAL.Properties.SetProperty(cn, "LASTBACKUP", DateTime.Now.ToString(), "LASTBACKUP");
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
            }
            catch (OperationCanceledException)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception error)
            {                
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Backup error: " + error.Message, error));
            }
            finally
            {                
                State = TariscopeTaskState.Stop;
            }
        }
    }
}
