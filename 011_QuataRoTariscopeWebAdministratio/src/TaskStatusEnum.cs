/*
 * Three task states: NotRunning at 0, Running at 1, Queued at 2.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum TaskStatusEnum
    {
        NotRunning,
        Running,
        Queued
    }
}
