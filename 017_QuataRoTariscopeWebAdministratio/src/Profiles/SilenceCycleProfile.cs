/*
 * Settings for the silence monitoring cycle: work hours, days off, how the day is divided,
 * notification modes and which PBXs to leave out. The constructor fills in defaults. Three helpers
 * turn these flat settings into values the cycle can test: the current hour against work time, the
 * day-off flags as a list, and the disabled PBX text as ids.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;


namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles
{
    public class SilenceCycleProfile
    {
        public string TariscopeConnectionString { get; set; }

        public String DatabaseConnectionString { get; set; }

        public Int32 PrevPeriodMonths { get; set; }

        public Int32 LogLevel { get; set; }

        public float InaccuracyTreshold { get; set; }

        public Int32 WorkTimeFrom { get; set; }

        public Int32 WorkTimeTo { get; set; }

        public Int32 SkipEmptyDays { get; set; }

        public DayDivisionType DivisionType { get; set; }

        public bool MondayIsDayOff { get; set; }

        public bool TuesdayIsDayOff { get; set; }

        public bool WednesdayIsDayOff { get; set; }

        public bool ThursdayIsDayOff { get; set; }

        public bool FridayIsDayOff { get; set; }

        public bool SaturdayIsDayOff { get; set; }

        public bool SundayIsDayOff { get; set; }

        public bool IsAdaptiveInterval { get; set; }

        public bool IsSeparatePBX { get; set; }

        public Int32 ActionIntervalSec { get; set; }

        public Int32? HolidaySource { get; set; }

        public string EmailAdresses { get; set; }

        public string EmailBody { get; set; }

        public string EmailSubject { get; set; }

        public bool EnableNotification { get; set; }

        public NotificationType WorktimeNotification { get; set; }

        public NotificationType NonWorktimeNotification { get; set; }

        public int CDRReceivingInterval { get; set; }

        public bool EnabledCDRReceivingInterval { get; set; }

        public string DisabledPBXs { get; set; }

        public SilenceCycleProfile()
        {
            // By default the action interval is 300 seconds, and the CDR receiving interval is 600
            // but stays off until EnabledCDRReceivingInterval is set.
            ActionIntervalSec = 300;
            CDRReceivingInterval = 60 * 10;
            EnabledCDRReceivingInterval = false;
            PrevPeriodMonths = 6;
            LogLevel = 4;
            SkipEmptyDays = 4;
            EmailBody = "{body}";
            InaccuracyTreshold = 50;
            DivisionType = DayDivisionType.OneHour;
            // Only Saturday and Sunday start as days off, and work time starts as 8 to 16.
            SaturdayIsDayOff = true;
            WorkTimeFrom = 8;
            WorkTimeTo = 16;
            SundayIsDayOff = true;
            HolidaySource = null;
            WorktimeNotification = NotificationType.Once;
            NonWorktimeNotification = NotificationType.Once;
            EnableNotification = true;
        }

        /// <summary>
        /// The hour is compared with From inclusive and To exclusive. With 8 and 16, 8:00 through
        /// 15:59 counts as work time and 16:00 does not. From must be below To for any hour to
        /// match.
        /// </summary>
        public bool IsWorkTimeNow() => DateTime.Now.Hour >= WorkTimeFrom && DateTime.Now.Hour < WorkTimeTo;

        public List<DayOfWeek> GetDayOffs()
        {
            // Days are added Monday first. The defaults give Saturday then Sunday, and with all
            // flags off the list is empty.
            List<DayOfWeek> days = new List<DayOfWeek>();
            if (MondayIsDayOff) days.Add(DayOfWeek.Monday);
            if (TuesdayIsDayOff) days.Add(DayOfWeek.Tuesday);
            if (WednesdayIsDayOff) days.Add(DayOfWeek.Wednesday);
            if (ThursdayIsDayOff) days.Add(DayOfWeek.Thursday);
            if (FridayIsDayOff) days.Add(DayOfWeek.Friday);
            if (SaturdayIsDayOff) days.Add(DayOfWeek.Saturday);
            if (SundayIsDayOff) days.Add(DayOfWeek.Sunday);

            return days;
        }

        public List<Int32> GetDisabledPBXs()
        {
            List<Int32> PBXs = new List<int>();
            if (!string.IsNullOrWhiteSpace(DisabledPBXs))
            {

                // Empty entries are dropped, entries that fail to parse are skipped, and
                // duplicates are kept. For example, "3,,x, 7,3" gives 3, 7 and 3, because
                // Int32.TryParse accepts surrounding spaces.
                var tmp = DisabledPBXs.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (var item in tmp)
                {
                    if (Int32.TryParse(item, out Int32 id))
                        PBXs.Add(id);
                }

            }

            return PBXs;
        }

    }
}
