using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using System;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces
{
    /// <summary>
    /// A job the scheduler runs: it starts on its own thread, reports messages while it works and
    /// raises OnCompleted once with its outcome.
    /// </summary>
    public interface ITariscopeTask : IDisposable
    {
        event TaskMessageEventHandler OnMessage;
        event TaskCompletedEventHandler OnCompleted;

        TariscopeTaskState State { get; set; }

        /// <summary>The database job this task runs.</summary>
        QuataRo.Tariscope.DAL.Job CurrentTask { get; set; }

        void SetMainService(ISchedulerService MainService);

        void Start();

        void Stop();
    }
}
