/*
 * Ten task action kinds, numbered 0 to 9 in declaration order, from Report to Newsletter.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum TaskActionEnum
    {
        Report,
        FullBackup,
        DifferentialBackup,
        BackupCalls,
        UpdateCurrency,
        SynchronizeSubscribersAD,
        ChargeServices,
        Execute,
        Group,
        Newsletter
    }
}
