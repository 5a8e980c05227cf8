/*
 * Migrates telephone codes into a new code table on a background thread, reporting progress
 * through Processing and finishing with Completed. Start runs Work, which reads the ids chosen by
 * GET_IDS and loads and converts each code on five worker threads. It then inserts the results
 * with one thread per first character of the code, copies tariff links for the inserted codes on
 * five more threads, and finally rewrites each PBX country code. SetSettings must be called before
 * Start, because ConvertCode reads Settings. Each database helper opens its own connection through
 * Helpers.GetConnection, so threads share no connection; they share the converted bag and the
 * percent and counter locals.
 */
using System.Data.SqlClient;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using TSWebAdmin.MainApp.Strings;
using TSWebAdmin.MainApp.Utils;

namespace TSWebAdmin.MainApp.Core
{
    //----------------------------------------------------------------------------------------
    // Движок обработки (в отдельном потоке рабочего приложения)
    //----------------------------------------------------------------------------------------
    public class MigrateCodesEngine
    {
        /// <summary>
        /// Both events are raised from threads created here, so handlers run off the caller's
        /// thread and must marshal to any UI themselves.
        /// </summary>
        public event MigrateCodesEngineProcessEventHandler Processing;
        public event MigrateCodesEngineCompletedEventHandler Completed;

        // Текст запроса GET_IDS.
        private const string GET_IDS = "select ID from Telephones where Code not like 'k%' AND ProviderID in ((select IncomingProviderID from CallProvider where ID > 2) union (select OutgoingProviderID from CallProvider where ID > 2))";
        // Текст запроса GET_CODE.
        private const string GET_CODE = "select T.Code, T.FromDate, T.ToDate, TD.Description from Telephones as T join TelephonesDescription as TD on TD.TelephoneID=T.ID where T.ID={0}";
        // Текст запроса GET_TARIF.
        private const string GET_TARIF = "select TT.TarifID, T.CallType, T.CategoryID, T.ProviderID from Telephones as T join TarifTelephones as TT on TT.TelephoneID=T.ID and TT.TarifID > 1 where T.ID={0}";
        // Текст запроса GET_NEW_CODE_ID.
        private const string GET_NEW_CODE_ID = "select ID from TelephoneCodes where Code=@code";
        // Текст запроса GET_PBXS.
        private const string GET_PBXS = "select ID, CountryCode from PBXs";
        // Текст запроса UPDATE_PBX.
        private const string UPDATE_PBX = "update PBXs set CountryCode=@countryCode where ID=@id";

        /// <summary>
        /// Number of equal slices; the split loops run TASKS_COUNT + 1 threads, the extra one
        /// taking the remainder.
        /// </summary>
        private const int TASKS_COUNT = 4;

        private readonly string ConnectionString;
        private MigrateCodesSettings Settings;

        /// <summary>
        /// Private, so instances come only from Instance.
        /// </summary>
        private MigrateCodesEngine(string ConnectionString)
        {
            this.ConnectionString = ConnectionString;
        }

        public static MigrateCodesEngine Instance(string cn)
        {
            return new MigrateCodesEngine(cn);
        }

        public void SetSettings(MigrateCodesSettings Settings)
        {
            this.Settings = Settings;
        }

        /// <summary>
        /// Returns at once; a new Thread is a foreground thread by default, so the process stays
        /// alive until Work ends.
        /// </summary>
        public void Start()
        {
            Thread thread = new Thread(Work);
            thread.Start();
        }

        /// <summary>
        /// Runs synchronously on the caller's thread; NewCommand with true first asks the server
        /// for the procedure's parameters.
        /// </summary>
        public void RefillLenghtCodes()
        {
            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewCommand(cn, "ab_mc_telephonecodes_rebuildstorage", true);
            cmd.ExecuteNonQuery();
        }

        private void Work()
        {
            // In this phase the percent values are fixed stage markers, not measured progress.
            Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.BeginLoad, Resource.Initialization, 49));

            var ids = GetCodeIDs();
            if (ids.Count > 0)
            {
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.LoadedCount, ids.Count), Resource.Initialization, 50));
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.TimeAdvice, Resource.Initialization, 77));
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.FreezeAdvice, Resource.Initialization, 99));

                var converted = new ConcurrentBag<CodeModel>();
                int percent = 0;
                var threads = new List<Thread>(TASKS_COUNT * 3 + 2);
                // With fewer than TASKS_COUNT ids threadSize is 0, so the first slices are empty
                // and the last worker takes every id.
                int threadSize = ids.Count / TASKS_COUNT;
                for (int j = 0; j <= TASKS_COUNT; j++)
                {
                    // Each worker loads, converts and collects the codes of its slice; ids for
                    // which GetCode returns null are dropped, so converted can end up smaller than
                    // ids.
                    var thread = new Thread((data) =>
                    {
                        foreach (int id in data as List<int>)
                        {
                            // Read before the item is added and shared by all workers, so the last
                            // writer wins; with 200 of 1000 converted it is 20.
                            percent = converted.Count * 100 / ids.Count;
                            var code = GetCode(id);
                            if (code != null)
                            {
                                code.Code = ConvertCode(code.Code);
                                try
                                {
                                    converted.Add(code);
                                }
                                catch
                                {
                                }
                            }
                        }
                        Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.ThreadConverted, (data as List<int>).Count), Resource.ConvertCodes, percent));
                    });
                    // With 10 ids threadSize is 2, so j = 0..3 take two ids each and j = 4 takes
                    // Skip(8), the last two; with 11 ids the last slice has three.
                    thread.Start(ids.Skip(threadSize * j).Take(j == TASKS_COUNT ? int.MaxValue : threadSize).ToList());
                    threads.Add(thread);
                }

                // All conversions must finish before grouping reads the bag.
                foreach (var thread in threads)
                {
                    thread.Join();
                }
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.TotalConverted, converted.Count), Resource.ConvertCodes, percent));

                try
                {
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.SortingByLenght, Resource.Sorting, 49));
                    var byLenConverted = converted.OrderBy(x => x.Code.Length);
                }
                catch (Exception ex)
                {
                    // A sorting failure is only reported; the run goes on.
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.OrderException, Resource.Error, 55));
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(ex.Message, Resource.Sorting, 55));
                }

                try
                {
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.SortingByCode, Resource.Sorting, 99));
                    var byCodeConverted = converted.OrderBy(x => x.Code);
                }
                catch (Exception ex)
                {
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.OrderException, Resource.Error, 55));
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(ex.Message, Resource.Sorting, 66));
                }

                percent = 0;
                int count = 1;
                threads = new List<Thread>();
                IEnumerable<IGrouping<char, CodeModel>> items;
                try
                {
                    // Codes are grouped by their first character, and empty codes are left out of
                    // insertion.
                    items = converted
                        .Where(item => item.Code.Length > 0)
                        .GroupBy(item => item.Code[0])
                        .Select(g => g);
                }
                catch (Exception ex)
                {
                    // A grouping failure ends the run with a Completed of zero totals.
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.MakeGroupError, Resource.Error, 55));
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(ex.Message, Resource.Error, 99));
                    Completed?.Invoke(new MigrateCodesEngineCompletedEventArg(0, 0));
                    return;
                }

                if (items == null)
                {
                    Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.MakeGroupError, Resource.Error, 99));
                    Completed?.Invoke(new MigrateCodesEngineCompletedEventArg(0, 0));
                    return;
                }
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.SortingByGroup, items.Count()), Resource.Sorting, 99));

                // One thread per distinct first character, so the thread count depends on the
                // data: codes starting with '0' and '3' give two threads.
                foreach (var group in items)
                {
                    var thread = new Thread((data) =>
                    {
                        foreach (var code in data as List<CodeModel>)
                        {
                            // Shared counter starting at 1, so with 50 of 200 saved the value is
                            // 25.
                            percent = count * 100 / converted.Count;
                            // NewID is -1 for a non-numeric code and 0 when no existing id is
                            // found, and both skip the tariff step below.
                            code.NewID = InsertToDatabase(code);
                            count++;
                        }
                        Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.ThreadSaved, group.Key, (data as List<CodeModel>).Count), Resource.SaveToDatabase, percent));
                    });
                    thread.Start(group.ToList());
                    threads.Add(thread);
                }

                foreach (var thread in threads)
                {
                    thread.Join();
                }

                // Apply tarifs
                percent = 0;
                int inserted = 1;
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.BeginLoadRates, Resource.ApplyRatings, percent));
                threads = new List<Thread>();
                // The converted codes are split again into TASKS_COUNT + 1 slices in the same way
                // as the ids.
                threadSize = converted.Count / TASKS_COUNT;
                for (int j = 0; j <= TASKS_COUNT; j++)
                {
                    var thread = new Thread((data) =>
                    {
                        foreach (var code in data as List<CodeModel>)
                        {
                            percent = inserted * 100 / converted.Count;
                            // The rate is looked up by the old telephone id, and a tariff is saved
                            // only when both a rate and a positive new id exist.
                            var rate = GetRate(code.OldID);
                            if (rate != null && code.NewID > 0)
                                SaveTarif(rate, code.NewID);
                            inserted++;
                        }
                        Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.ThreadRating, (data as List<CodeModel>).Count), Resource.ApplyRatings, percent));
                    });
                    thread.Start(converted.Skip(threadSize * j).Take(j == TASKS_COUNT ? int.MaxValue : threadSize).ToList());
                    threads.Add(thread);
                }

                foreach (var thread in threads)
                {
                    thread.Join();
                }

                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.UpdateCountrycode, Resource.UpdateSettings, 49));
                var pbxs = GetPBXs();
                // Turning on all four flags makes ConvertCode apply every rule to PBX country
                // codes; this changes the settings object the caller passed in.
                Settings.FormatInternationalCode = true;
                Settings.FormatLongAndInternationalCode = true;
                Settings.FormatNoPlus = true;
                Settings.FormatPlus = true;
                foreach (var pbx in pbxs)
                {
                    try
                    {
                        // A failure on one PBX is reported and the loop moves on to the next.
                        UpdatePBX(pbx.ID, ConvertCode(pbx.CountryCode));
                    }
                    catch (Exception ex)
                    {
                        Processing?.Invoke(new MigrateCodesEngineProcessEventArg(string.Format(Resource.ExceptionMsg, ex.Message), Resource.Exception, 100));
                    }
                }

                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.Completed, Resource.Completed, 100));
                // Total is the number of ids read and Processed the number of codes loaded, not
                // the number inserted.
                Completed?.Invoke(new MigrateCodesEngineCompletedEventArg(ids.Count, converted.Count));
            }
            else
            {
                // No matching ids: the run finishes at once with zero totals.
                Processing?.Invoke(new MigrateCodesEngineProcessEventArg(Resource.CompletedNoCodes, Resource.Completed, 100));
                Completed?.Invoke(new MigrateCodesEngineCompletedEventArg(0, 0));
            }
        }

        /// <summary>
        /// Rows whose first column cannot be read as an int are skipped without notice.
        /// </summary>
        private List<int> GetCodeIDs()
        {
            List<int> ids = new List<int>();

            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewQuery(cn, GET_IDS, 30);
            using SqlDataReader rs = cmd.ExecuteReader();
            while (rs.Read())
            {
                try
                {
                    if (rs.HasRows)
                        ids.Add(rs.GetInt32(0));
                }
                catch
                {

                }
            }

            return ids;
        }

        /// <summary>
        /// Rows whose PBXModel constructor throws, for example on a NULL CountryCode, are skipped.
        /// </summary>
        private List<PBXModel> GetPBXs()
        {
            List<PBXModel> list = new List<PBXModel>();

            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewQuery(cn, GET_PBXS, 30);
            using SqlDataReader rs = cmd.ExecuteReader();
            while (rs.Read())
            {
                try
                {
                    if (rs.HasRows)
                        list.Add(new PBXModel(rs));
                }
                catch
                {

                }
            }

            return list;
        }

        /// <summary>
        /// Parameterized update of one PBX, using its own connection.
        /// </summary>
        public void UpdatePBX(int ID, string CountryCode)
        {
            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewQuery(cn, UPDATE_PBX, 30);
            cmd.Parameters.AddWithValue("@countryCode", CountryCode);
            cmd.Parameters.AddWithValue("@id", ID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// The rules are tried in order and the first match wins. Example with LongdistanceCode
        /// "8", InternationalCode "10" and CountryCode "7", all flags on: "+380" gives "380" and
        /// "810380" gives "380". "495" matches neither prefix and comes back unchanged. "10"
        /// reaches the last rule and becomes "010".
        /// </summary>
        private string ConvertCode(string Code)
        {
            if (Settings.FormatPlus && Code.StartsWith("+"))
                return Code.TrimStart('+');

            if (Settings.FormatNoPlus && !Code.StartsWith(Settings.LongdistanceCode + Settings.InternationalCode) && !Code.StartsWith(Settings.InternationalCode))
                return Code;

            if (Settings.FormatLongAndInternationalCode && Code.StartsWith(Settings.LongdistanceCode + Settings.InternationalCode))
                return Code.Substring((Settings.LongdistanceCode + Settings.InternationalCode).Length);

            // With FormatNoPlus on, a code starting with LongdistanceCode but not with
            // InternationalCode has already returned unchanged, so this rule then only sees such
            // codes when FormatNoPlus is off: "8495" gives "7495".
            if (Settings.FormatInternationalCode && Code.StartsWith(Settings.LongdistanceCode))
                return Settings.CountryCode + Code.Substring(Settings.LongdistanceCode.Length);

            if (!Code.StartsWith("0"))
                return "0" + Code;

            return Code;
        }

        /// <summary>
        /// Returns the first row only, tagged with the requested id so the tariff step can find the
        /// old record; it returns null when there is no row or the row cannot be read.
        /// </summary>
        private CodeModel GetCode(int ID)
        {
            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewQuery(cn, string.Format(GET_CODE, ID), 30);
            using SqlDataReader rs = cmd.ExecuteReader();
            while (rs.Read())
            {
                try
                {
                    if (rs.HasRows)
                        return new CodeModel(rs) { OldID = ID };
                }
                catch
                {

                }
            }

            return null;
        }

        /// <summary>
        /// Only codes that parse as an int, with or without spaces, are inserted: "380 44" passes
        /// as "38044", while "12345678901" exceeds the int range and yields -1.
        /// </summary>
        private int InsertToDatabase(CodeModel code)
        {
            if (!int.TryParse(code.Code, out _)
                && !int.TryParse(code.Code.Replace(" ", ""), out _))
                return -1;

            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewCommand(cn, "ab_mc_telephonecodes_add", true);
            cmd.Parameters["@parentID"].Value = -1;
            cmd.Parameters["@name"].Value = code.Name;
            cmd.Parameters["@code"].Value = code.Code.Replace(" ", "");
            cmd.Parameters["@from"].Value = code.FromDate;
            cmd.Parameters["@to"].Value = code.ToDate;
            // A result of zero or less is treated as a duplicate, and the existing row's id is
            // looked up by the same space-free code.
            int ID = Convert.ToInt32(cmd.ExecuteScalar());
            if (ID <= 0)
            {
                // duplicate
                using SqlCommand code_rd = NewQuery(cn, GET_NEW_CODE_ID, 30);
                code_rd.Parameters.AddWithValue("@code", code.Code.Replace(" ", ""));
                // If no row matches, ExecuteScalar returns null and Convert.ToInt32 turns it into
                // 0.
                ID = Convert.ToInt32(code_rd.ExecuteScalar());
            }

            return ID;
        }

        /// <summary>
        /// First matching tariff row for the old telephone id, or null.
        /// </summary>
        private RateModel GetRate(int ID)
        {
            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewQuery(cn, string.Format(GET_TARIF, ID), 30);
            using SqlDataReader rs = cmd.ExecuteReader();
            while (rs.Read())
            {
                try
                {
                    if (rs.HasRows)
                        return new RateModel(rs) { CodeID = ID };
                }
                catch
                {

                }
            }

            return null;
        }

        private void SaveTarif(RateModel rate, int CodeID)
        {
            using SqlConnection cn = Helpers.GetConnection(ConnectionString);
            using SqlCommand cmd = NewCommand(cn, "ab_mc_telephonecodes_savetariff", true);
            cmd.Parameters["@codeID"].Value = CodeID;
            cmd.Parameters["@tariffID"].Value = rate.TarifID;
            cmd.Parameters["@callType"].Value = rate.CallType;
            cmd.Parameters["@categoryID"].Value = rate.CategoryID;
            cmd.Parameters["@providerID"].Value = rate.ProviderID;
            // The @toall parameter is always 0 here.
            cmd.Parameters["@toall"].Value = 0;
            cmd.ExecuteNonQuery();
        }

        //----------------------------------------------------------------------------
        // Создание новой команды.
        //----------------------------------------------------------------------------
        public static SqlCommand NewCommand(SqlConnection cn, string ProcName, bool ReadParams = true)
        {
            SqlCommand cmd = new SqlCommand(ProcName, cn);
            cmd.CommandType = CommandType.StoredProcedure;

            if (ReadParams) SqlCommandBuilder.DeriveParameters(cmd);

            return cmd;
        }

        public static SqlCommand NewQuery(SqlConnection cn, string Text, int CommandTimeout = 30)
        {
            // CommandTimeout is in seconds.
            return new SqlCommand(Text, cn) { CommandTimeout = CommandTimeout };
        }
    }

    public delegate void MigrateCodesEngineProcessEventHandler(MigrateCodesEngineProcessEventArg args);

    // Аргументы события обработки (сигнал от рабочего приложения).
    public class MigrateCodesEngineProcessEventArg : EventArgs
    {
        private readonly string Message;
        private readonly string ProcessName;
        private readonly int Percent;

        public MigrateCodesEngineProcessEventArg(string Message, string ProcessName, int Percent)
        {
            this.Message = Message;
            this.ProcessName = ProcessName;
            this.Percent = Percent;
        }

        public string GetMessage()
        {
            // The timestamp is taken when the message is read, not when the event was created.
            return $"{System.DateTime.Now}: {Message}\n";
        }

        public int GetPercent()
        {
            return Percent;
        }

        public string GetProcessName()
        {
            return ProcessName;
        }
    }

    public delegate void MigrateCodesEngineCompletedEventHandler(MigrateCodesEngineCompletedEventArg args);

    // Аргументы события окончания
    public class MigrateCodesEngineCompletedEventArg : EventArgs
    {
        /// <summary>
        /// Completed passes the number of ids read as Total and the number of codes loaded as
        /// Processed, or zero for both on early exit.
        /// </summary>
        public int Total { get; private set; }
        public int Processed { get; private set; }

        public MigrateCodesEngineCompletedEventArg(int Total, int Processed)
        {
            this.Total = Total;
            this.Processed = Processed;
        }
    }
}
