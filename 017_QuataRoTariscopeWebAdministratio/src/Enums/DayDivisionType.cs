/*
 * Day slice lengths from thirty minutes to a full day, numbered zero to five.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum DayDivisionType
    {
        ThirtyMinutes = 0,
        OneHour = 1,
        TwoHours = 2,
        SixHours = 3,
        TwelveHours = 4,
        FullDay = 5
    }
}
