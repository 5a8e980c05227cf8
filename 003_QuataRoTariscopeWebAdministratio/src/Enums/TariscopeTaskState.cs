namespace QuataRo.Tariscope.WebAdministration.Scheduler.Enums
{
    /// <summary>
    /// Life of a scheduler task: Start sets Running, then Run once the work is handed to its
    /// thread; Stop sets Stopping, then Stop. A task not yet started is in Stop.
    /// </summary>
    public enum TariscopeTaskState
    {
        Stop,
        Running,
        Run,
        Stopping
    }
}
