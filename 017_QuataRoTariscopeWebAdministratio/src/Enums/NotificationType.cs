/*
 * Two notification modes: once (zero) or on every action (one).
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum NotificationType
    {
        Once = 0,
        EveryAction = 1
    }
}
