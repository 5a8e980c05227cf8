using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders
{
    /// <summary>
    /// Завантажувач даних для моделі. Завантажує максимальну тишу по безперервних інтервалах.
    /// </summary>
    public class SilenceCycleDataLoader : IDataLoader
    {
        /// <summary>
        /// Перший день для завантаження даних.
        /// </summary>
        public DateTime Begin { get; }
        /// <summary>
        /// Останній день для завантаження даних.
        /// </summary>
        public DateTime End { get; }
        /// <summary>
        /// Строка підключення до бази з даними для завантажувача даних. 
        /// </summary>
        public string ConnectionString { get; }
        /// <summary>
        /// Список даних які представлені у вигляді успадкованої моделі від <see cref="IInputData"/> і мають співпадати як по кількості так і по типу даних з моделлю для навчання та предікта.
        /// </summary>
        public List<IInputData> Data { get; }
        /// <summary>
        /// Максимальний інтервал для обрахунку моделі.
        /// </summary>
        private int DayInterval { get; }
        private int WorkTimeFrom { get; }
        private int WorkTimeTo { get; }
        private DayOfWeek[] DayOffs { get; }
        private KeyValuePair<int, int>[] Holidays { get; set; }
        private int EmptyDays { get; }
        private int MaxEmptyInterval { get; }
        private int IntervalsInDay { get; }
        /// <summary>
        /// Конструктор, яким ініціалізуються всі початкові дані які потім будуть використані. ВАЖЛИВО!!! Дата початку перетворюється до першого дня місяця, а дата кінця - до останнього дня місяця.
        /// </summary>
        /// <param name="Profile">Профіль для завантаження даних. Має в середині усі налаштування для завантаження.</param>
        /// <param name="Begin">Дата початку обрахунків для START режиму.</param>
        /// <param name="End">Дата кінця обрахунків для START режиму.</param>
        public SilenceCycleDataLoader(SilenceCycleProfile Profile, DateTime Begin, DateTime End)
        {
            // Widening to whole months means Load() always covers complete calendar months, even
            // when the caller passes mid-month dates.
            this.Begin = Begin.FirstDay();
            this.End = End.LastDay();
            this.ConnectionString = Profile.DatabaseConnectionString;
            // DayInterval is the length of one slot in seconds; each loop step in Load moves
            // forward by exactly this amount.
            this.DayInterval = Profile.DivisionType.ToSeconds();
            // The number of slots per day comes from whole-number division, so a slot length that
            // does not divide 86400 leaves a short remainder of the day out of the count.
            this.IntervalsInDay = 86400 / DayInterval;
            this.WorkTimeFrom = Profile.WorkTimeFrom;
            this.WorkTimeTo = Profile.WorkTimeTo;
            this.DayOffs = Profile.GetDayOffs().ToArray();
            this.EmptyDays = Profile.SkipEmptyDays;
            // This is the silence sum of a block of EmptyDays days in which every slot returned
            // the full interval. For example, 3600-second slots and EmptyDays = 2 give 24 * 3600 *
            // 2 = 172800.
            this.MaxEmptyInterval = IntervalsInDay * DayInterval * EmptyDays;
            Data = new List<IInputData>();
            // When there is no holiday source, Holidays is set to an empty array rather than left
            // null, because Load calls Contains on it for every slot.
            if (Profile.HolidaySource != null)
                LoadHolidays(Profile.HolidaySource.Value);
            else
                Holidays = new KeyValuePair<int, int>[0];
        }
        /// <summary>
        /// Метод для початку завантаження даних. Перед цим має бути ініціалізовано та передано обовязкові поля(або ж всі) у конструктор. Дані завантажуються з діапазону заданих дат.
        /// </summary>
        public void Load()
        {
            // A PBXID of -1 means "all exchanges" and makes Load use the all-PBX stored procedure.
            Load(-1, Begin, End);
        }
        /// <summary>
        /// Метод для початку завантаження даних. Перед цим має бути ініціалізовано та передано обовязкові поля(або ж всі) у конструктор для TRAIN роботи. Дані завантажуються з діапазону заданих дат. MC_BRANCH. Номер АТС.
        /// </summary>
        public void LoadTrain(int PBXID)
        {
            Load(PBXID, Begin, End);
        }
        /// <summary>
        /// Метод для початку завантаження даних. Перед цим має бути ініціалізовано та передано обовязкові поля(або ж всі) у конструктор для TEST роботи. Дані завантажуються з діапазону заданих дат. MC_BRANCH. Номер АТС.
        /// </summary>
        public void LoadTest(int PBXID, DateTime From, DateTime To)
        {
            Load(PBXID, From, To);
        }
        /// <summary>
        /// Метод для початку завантаження даних. Перед цим має бути ініціалізовано та передано обовязкові поля(або ж всі) у конструктор. Дані завантажуються з діапазону заданих дат.
        /// </summary>
        public void Load(int PBXID, DateTime From, DateTime To)
        {
            // Any failure is logged and rethrown; Data may be left partly filled with whatever
            // blocks were flushed before the error.
            try
            {
                using (var cn = MSSQL.GetConnection(ConnectionString))
                {
                    var dt = From;
                    int inum = 1;
                    var daynum = dt.Day;
                    int emptycounter = 0;
                    var list = new List<SilenceCycleInputData>();
                    while (dt <= To)
                    {
                        // Each slot needs one database round trip, so a month of hourly slots
                        // issues about 720 queries.
                        using (var cmd = PBXID == -1 ? GetCMDForAll(cn, dt) : GetCMDForPBX(cn, dt, PBXID))
                        {
                            var charge = (int)cmd.ExecuteScalar();
                            // A result of -1 is treated as a slot that was silent for its whole
                            // length.
                            if (charge == -1)
                                charge = DayInterval;
                            // Holidays are matched on month and day only, so a holiday date from
                            // any year marks the same day in every year. The business-hours flag
                            // compares whole hours, and WorkTimeTo counts as inclusive.
                            list.Add(new SilenceCycleInputData { Year = dt.Year, Month = dt.Month, Day = dt.Day, IntervalNum = inum, MaxSilence = charge, IsBusines = dt.Hour < WorkTimeFrom || dt.Hour > WorkTimeTo ? 0 : 1, IsHolliday = Holidays.Contains(new KeyValuePair<int, int>(dt.Month, dt.Day)) ? 1 : 0, IsDayOff = dt.IsDayOff(DayOffs) ? 1 : 0 });
                        }
                        dt = dt.AddSeconds(DayInterval);
                        // emptycounter counts day boundaries crossed, not days that were actually
                        // empty. The emptiness test happens below, when a block is flushed.
                        if (daynum != dt.Day)
                        {
                            inum = 1;
                            emptycounter++;
                            daynum = dt.Day;
                        }
                        else
                            inum++;
                        if (emptycounter >= EmptyDays)
                        {
                            // After every EmptyDays days the buffered block is flushed. A block
                            // whose silence adds up to the full-empty total is dropped, because it
                            // had no calls at all.
                            if (list.Sum(x => x.MaxSilence) != MaxEmptyInterval)
                                this.Data.AddRange(list);
                            list.Clear();
                            emptycounter = 0;
                        }
                    }
                    // The trailing partial block is always kept, because the empty check is never
                    // applied to it.
                    this.Data.AddRange(list);
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                throw;
            }
        }
        /// <summary>
        /// Метод для збереження завантаженних даних у файл
        /// </summary>
        /// <param name="FilePath">Шлях куди зберегти файл</param>
        /// <param name="Delimiter">Роздільник даних</param>
        public void SaveCSV(string FilePath, string Delimiter = ",")
        {
            try
            {
                // Any existing file is deleted before the empty check, so saving with no data
                // leaves no file at all.
                if (System.IO.File.Exists(FilePath))
                    System.IO.File.Delete(FilePath);
                if (Data.Count <= 0) return;
                using (var stream = System.IO.File.CreateText(FilePath))
                {
                    stream.WriteLine(Data[0].GetCSVHeader(Delimiter));
                    // The cast to SilenceCycleInputData throws for any other IInputData item, and
                    // that exception is caught and logged below.
                    foreach (SilenceCycleInputData item in Data)
                    {
                        stream.WriteLine(item.GetCSVRow(Delimiter));
                    }

                }

            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }
        /// <summary>
        /// Отримання команди для запиту максимальної тиші за інтервал по всіх АТС.
        /// </summary>
        /// <param name="cn">З'єднання</param>
        /// <param name="dt">Дата з якої будуть вибірки даних</param>
        /// <returns></returns>
        private SqlCommand GetCMDForAll(SqlConnection cn, DateTime dt)
        {
            var cmd = MSSQL.NewCommand(cn, "ab_mc_ai_getsilenceforall", true);
            cmd.Parameters["@from"].Value = dt;
            // The interval end is the start plus one slot, matching the step size used in Load.
            cmd.Parameters["@to"].Value = dt.AddSeconds(DayInterval);
            return cmd;
        }
        /// <summary>
        /// Отримання команди для запиту максимальної тиші за інтервал по вказаній АТС.
        /// </summary>
        /// <param name="cn">З'єднання</param>
        /// <param name="dt">Дата з якої будуть вибірки даних</param>
        /// <param name="PBXID">Номер АТС</param>
        /// <returns></returns>
        private SqlCommand GetCMDForPBX(SqlConnection cn, DateTime dt, int PBXID)
        {
            var cmd = MSSQL.NewCommand(cn, "ab_mc_ai_getsilenceforpbx", true);
            cmd.Parameters["@from"].Value = dt;
            cmd.Parameters["@to"].Value = dt.AddSeconds(DayInterval);
            cmd.Parameters["@pbxid"].Value = PBXID;
            return cmd;
        }
        private void LoadHolidays(int ProviderId)
        {
            var holidays = new List<KeyValuePair<int, int>>();
            try
            {
                using (var cn = MSSQL.GetConnection(ConnectionString))
                {
                    // Rows with DayType 4 for either the incoming or the outgoing provider of the
                    // given call provider are read as holidays.
                    using (var cmd = MSSQL.NewQuery(cn, "select DayDate from DateModifiers where ProviderId in (select IncomingProviderID from CallProvider where Id = @providerId union select OutgoingProviderID from CallProvider where Id = @providerId) and DayType = 4", 30))
                    {
                        cmd.Parameters.AddWithValue("@providerId", ProviderId);
                        using (var Reader = cmd.ExecuteReader())
                        {
                            if (Reader.HasRows)
                                while (Reader.Read())
                                {
                                    var dt = Reader.GetDateTime(0);
                                    holidays.Add(new KeyValuePair<int, int>(dt.Month, dt.Day));
                                }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            // This assignment runs even after a failure, so Holidays is never null; on error it
            // holds whatever was read before the failure.
            Holidays = holidays.ToArray();
        }
        /// <summary>
        /// Не обємпльонений метод, тому що нам не потрібно для даного завантажувача.
        /// </summary>
        [Obsolete("Not working", true)]
        public void Load(List<int> pbx)
        {
            throw new NotImplementedException("For this loader this method is not working so it do not implemented.");
        }
        /// <summary>
        /// Не обємпльонений метод, тому що нам не потрібно для даного завантажувача.
        /// </summary>
        [Obsolete("Not working", true)]
        public IInputData GetDataForAbonent(int Id, DateTime Begin, DateTime End)
        {
            throw new NotImplementedException("For this loader this method is not working so it do not implemented.");
        }
    }
}
