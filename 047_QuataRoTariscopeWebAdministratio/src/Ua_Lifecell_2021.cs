/*
 * Imports a billing detail CSV through the script host. Init stores the host and the database
 * helper, and Main then reads the file in code page 1251 and turns each semicolon-separated row of
 * at least ten columns into a call, SMS or service record. A header row whose first column equals
 * NUMBER_A resets CurrentAbonentId, and the next row with a number in its first column resolves
 * that number to an abonent, creating one under the PBX's root department when the search finds
 * none. Service rows are charged to that current abonent, while call and SMS rows go to
 * Host.AddCall with the numbers from the row itself. A failure in one row is logged and the import
 * moves on.
 */
using System;
using System.Data;
using System.Data.Common;
using QuataRo.Tariscope.Common;
using System.Text;
using System.Globalization;
using System.IO;

//:import reference="%WebAdministration%\QuataRo.Tariscope.DatabaseModel.dll"
//:import reference="%WebAdministration%\QuataRo.Tariscope.Common.dll"
//:import file="..\Common\Common.cs"

public class Ua_Lifecell_2021 : IScript
{
    private const bool CREATE_ABONENT = true;
    private const char CSV_SEPARATOR = ';';
    private const string INTERNET_SERVICE_NAME = "Интернет услуги";

    private const string NUMBER_A = "Номер A";
    private const string SERVICE_LBL = "-";


    private const string INTERNET_SERVICES = "internet";
    private const string INCOMING_CALL = "входящие звонки";
    private const string OUTGOING_CALL_1 = "исходящие звонки";
    private const string OUTGOING_CALL_2 = "Переадресованные соединения";
    private const string INCOMING_SMS = "SMS входящие";
    private const string OUTGOING_SMS = "SMS исходящие";

    /// <summary>
    /// On .NET Core and later, GetEncoding(1251) works only once a code-pages encoding provider is
    /// registered; this static initializer runs when the type is first used.
    /// </summary>
    private static readonly Encoding ENCODING = Encoding.GetEncoding(1251);
    private static readonly CultureInfo CULTURE = CultureInfo.GetCultureInfoByIetfLanguageTag("ru-RU");

    private IScriptDatabaseHelper DBHelper;
    private IScriptHost Host;
    /// <summary>
    /// A value of 0 means unresolved and triggers a lookup on the next row with a number, and -1 is
    /// set by a header row with the same effect. A positive value is the abonent ID, which stays in
    /// force until the next header row.
    /// </summary>
    private int CurrentAbonentId = 0;

    /// <summary>
    /// Must run before Main, which relies on both Host and DBHelper.
    /// </summary>
    public void Init(IScriptHost host, IScriptDatabaseHelper dbHelper)
    {
        Host = host;
        DBHelper = dbHelper;
    }


    /*
     * 0  Числове поле містить номер А, з якого зроблено виклик
     * 1  Дата і час в форматі гггг-мм-дд чч:мм:сс - Початковий час указаний в часовому поясі +0300 Kyiv
     * 2  Назва, код або номер дзвоненого напряму (для вихідних викликів)
     * 3  Тривалість виклику
     * 4  Перелік тарифицированих послуг (для списання) Входящие звонки, Исходящие звонки, Вызываемый абонент принял перевызов, Переадресованные соединения…
     * 5  Статистична група
     * 6  Фактична тривалість
     * 7  Об'єм переданої інформації
     * 8  Загальна кількість SMS
     * 9  Сума дзвінків у грошовому співвідношенні
     */
    public void Main(object fileName)
    {
        // The whole file is read into memory up front; a missing file throws here, outside the try
        // blocks, so the error carries no line number.
        string[] lines = File.ReadAllLines(Convert.ToString(fileName), ENCODING);
        int i = 0;
        Logger.Status("start");
        try
        {
            foreach (var line in lines)
            {
                // i is the 1-based physical line number, counted before the empty-line skip so
                // that logged numbers match the file.
                i++;
                // Cancellation is checked once per line, and Main returns without error, leaving
                // the remaining lines unread.
                if (Host.IsCancelling)
                {
                    return;
                }

                if (string.IsNullOrEmpty(line))
                {
                    continue;
                }

                try
                {
                    var columns = CsvHelper.SplitCSV(line, CSV_SEPARATOR);
                    // Rows with fewer than ten columns are skipped silently, since every save
                    // method reads up to index 9.
                    if (columns.Length < 10)
                    {
                        continue;
                    }
                    // A header row forces a fresh abonent lookup on the next data row; because -1
                    // is not positive, the header itself can never reach SaveService.
                    if (columns[0] == NUMBER_A)
                    {
                        //Это шапка или что то в этом роде, значит будем ставить Nad Null
                        CurrentAbonentId = -1;
                    }
                    else if (CurrentAbonentId <= 0 && columns[0] != NUMBER_A && !string.IsNullOrWhiteSpace(columns[0]))
                    {
                        var rootDepartment = GetRootDepartment();
                        // A failed lookup returns 0, so CurrentAbonentId stays unresolved and the
                        // next row with a number retries.
                        CurrentAbonentId = GetAbonentByDn(columns[0], rootDepartment);
                    }

                    // Service rows need a resolved abonent; while CurrentAbonentId is 0 or -1,
                    // such a row falls through to the column 4 checks. Call and SMS rows below do
                    // not depend on CurrentAbonentId.
                    if (CurrentAbonentId > 0 && columns[2] == SERVICE_LBL)
                    {
                        SaveService(columns);
                    }
                    else if (CurrentAbonentId > 0 && columns[2] == INTERNET_SERVICES)
                    {
                        SaveService(columns);
                    }
                    else if (columns[4] == OUTGOING_CALL_1 || columns[4] == OUTGOING_CALL_2)
                    {
                        // Column 4 carries the charge type, and rows matching none of these
                        // markers are ignored.
                        SaveOutgoingCall(columns);
                    }
                    else if (columns[4] == INCOMING_CALL)
                    {
                        SaveIncomingCall(columns);
                    }
                    else if (columns[4] == INCOMING_SMS)
                    {
                        SaveIncomingSms(columns);
                    }
                    else if (columns[4] == OUTGOING_SMS)
                    {
                        SaveOutgoingSms(columns);
                    }

                }
                catch (Exception ex)
                {
                    // A bad row, such as one with an unparsable date or cost, is logged with its
                    // line number, and the loop continues.
                    Logger.Exception(new Exception($"Exception in line #{i}", ex));
                }


            }
        }
        catch (Exception ex)
        {
            // Reached only for errors outside the per-row try, such as from the cancellation
            // check; it rethrows with the last line number reached.
            throw new Exception($"Exception in line #{i}", ex);
        }
    }

    /// <summary>
    /// The subscriber's number from column 0 is the terminator and column 2 is the caller ID, with
    /// L000000 filling the originator side. An unreadable duration is saved as 0 seconds. For cost,
    /// "12,50" becomes "12.50" and parses invariantly as 12.50.
    /// </summary>
    private void SaveIncomingCall(string[] columns)
    {
        Host.AddCall(new CallModel
        {

            RecordType = RecordTypeEnum.Service,
            CallDuration = Convert.ToInt32(GetDuration(columns[6]).TotalSeconds),
            CallDateTime = DateTime.Parse(columns[1], CULTURE),

            Originator = "L000000",
            Terminator = columns[0].Trim(),

            CLID = columns[2].Trim(),

            Cost = decimal.Parse(columns[9].Replace(',', '.'), CultureInfo.InvariantCulture),
            CallType = 6,
            ProjectCode = columns[5]
        });
    }
    /// <summary>
    /// Mirrors SaveIncomingCall, with column 0 as the originator, column 2 as the dialled number,
    /// and L000000 on the terminator side.
    /// </summary>
    private void SaveOutgoingCall(string[] columns)
    {

        Host.AddCall(new CallModel
        {

            RecordType = RecordTypeEnum.Service,
            CallDuration = Convert.ToInt32(GetDuration(columns[6]).TotalSeconds),
            CallDateTime = DateTime.Parse(columns[1], CULTURE),

            Originator = columns[0].Trim(),
            Terminator = "L000000",

            DialNumber = columns[2].Trim(),

            Cost = decimal.Parse(columns[9].Replace(',', '.'), CultureInfo.InvariantCulture),
            CallType = 6,
            ProjectCode = columns[5]
        });
    }
    /// <summary>
    /// Like SaveOutgoingCall, but with no duration or ProjectCode, an empty CLID, and CallType 13.
    /// </summary>
    private void SaveOutgoingSms(string[] columns)
    {

        Host.AddCall(new CallModel
        {

            RecordType = RecordTypeEnum.Service,
            CallDateTime = DateTime.Parse(columns[1], CULTURE),

            Originator = columns[0].Trim(),
            Terminator = "L000000",

            DialNumber = columns[2].Trim(),

            CLID = "",

            Cost = decimal.Parse(columns[9].Replace(',', '.'), CultureInfo.InvariantCulture),
            CallType = 13
        });
    }
    /// <summary>
    /// Like SaveIncomingCall, but with no duration or ProjectCode, and with CallType 13.
    /// </summary>
    private void SaveIncomingSms(string[] columns)
    {

        Host.AddCall(new CallModel
        {

            RecordType = RecordTypeEnum.Service,
            CallDateTime = DateTime.Parse(columns[1], CULTURE),

            Originator = "L000000",
            Terminator = columns[0].Trim(),

            CLID = columns[2].Trim(),

            Cost = decimal.Parse(columns[9].Replace(',', '.'), CultureInfo.InvariantCulture),
            CallType = 13
        });
    }
    private void SaveService(string[] columns)
    {
        // Internet rows are filed under the fixed INTERNET_SERVICE_NAME service, and any other
        // service row uses its column 4 text as the service name, which GetServiceId creates if it
        // is absent. Main calls this only while CurrentAbonentId is positive.
        Host.AddService(new ServiceModel
        {
            ServiceId = GetServiceId(columns[2] == INTERNET_SERVICES ? INTERNET_SERVICE_NAME : columns[4]),
            AbonentId = CurrentAbonentId,
            ServiceDate = DateTime.Parse(columns[1], CULTURE),
            Cost = decimal.Parse(columns[9].Replace(',', '.'), CultureInfo.InvariantCulture)
        });

    }

    /// <summary>
    /// Two stored-procedure reads share one connection. The PBX named by the host's PBXID property
    /// gives a NodeId, which stays 0 if no row is found, and that node gives the root department
    /// ID. The method returns 0 when the second read finds no row.
    /// </summary>
    private int GetRootDepartment()
    {
        int nodeId = 0;
        using (IDbConnection conn = DBHelper.GetConnection())
        {
            DbCommand cmd = DBHelper.GetCommand("ab_mc_pbxdetails", conn, true);
            cmd.Parameters["@id"].Value = Host.GetProperty("PBXID", null);
            using (IDataReader dr = cmd.ExecuteReader())
            {
                if (dr.Read())
                {
                    nodeId = Convert.ToInt32(dr["NodeId"]);
                }
            }

            cmd = DBHelper.GetCommand("ab_mc_departmentroot", conn, true);
            cmd.Parameters["@nodeid"].Value = nodeId;
            using (IDataReader dr = cmd.ExecuteReader())
            {
                if (dr.Read())
                {
                    return Convert.ToInt32(dr["ID"]);
                }
            }
            return 0;
        }
    }

    /// <summary>
    /// Returns the ID of the first abonent matching dn; if none matches, it creates an abonent
    /// named a.{dn} under rootDepartment and attaches dn to it. Any exception is logged, and the
    /// current value of result is returned, which is 0 unless the failure came after the abonent
    /// was created.
    /// </summary>
    private int GetAbonentByDn(string dn, int rootDepartment)
    {
        int result = 0;
        try
        {

            using (IDbConnection conn = DBHelper.GetConnection())
            {
                DbCommand cmd = DBHelper.GetCommand("ab_mc_abonentsearch2", conn, true);
                DBHelper.SetParameter("@dn", dn, cmd);
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        Logger.Status($"Abonent found: {dr["ID"]}");
                        return Convert.ToInt32(dr["ID"]);
                    }
                    // Closed so that the same connection can run the insert commands that follow.
                    dr.Close();

                    Logger.Status($"Try to create abonent with dn - {dn}");

                    cmd = DBHelper.GetCommand("ab_mc_abonentadd", conn, true);
                    DBHelper.SetParameter("@lastname", $"a.{dn}", cmd);
                    DBHelper.SetParameter("@departmentid", rootDepartment, cmd);
                    cmd.ExecuteNonQuery();
                    // Parameter 0 of ab_mc_abonentadd holds the new abonent ID after execution.
                    result = Convert.ToInt32(DBHelper.GetParameter(0, cmd));

                    cmd = DBHelper.GetCommand("ab_mc_dnadd", conn, true);
                    cmd.Parameters["@abonentid"].Value = result;
                    cmd.Parameters["@dn"].Value = dn;
                    cmd.ExecuteNonQuery();

                }
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
        }
        return result;
    }

    /// <summary>
    /// Looks the service up by exact name with a parameterised query, and when it is absent creates
    /// it with period 0, returning the new ID from parameter 0. Every service row costs at least
    /// one query.
    /// </summary>
    private int GetServiceId(string serviceName)
    {
        using (IDbConnection con = DBHelper.GetConnection())
        {
            // получаем подключение к БД
            DbCommand cmd = DBHelper.GetQuery("SELECT ID FROM Services WHERE Name=@name", con);
            DBHelper.AddParameter("@name", serviceName, cmd);
            using (IDataReader dr = cmd.ExecuteReader())
            {
                if (dr.Read())
                {
                    return dr.GetInt32(0);
                }
            }

            cmd = DBHelper.GetCommand("ab_mc_serviceadd", con, true);
            cmd.Parameters["@name"].Value = serviceName;
            cmd.Parameters["@period"].Value = 0;
            cmd.ExecuteNonQuery();
            return Convert.ToInt32(cmd.Parameters[0].Value);
        }
    }



    /// <summary>
    /// Accepts h:m:s, m:s or plain seconds after trimming; for example, "1:02:03" gives 3723 s,
    /// "2:05" gives 125 s and "45" gives 45 s. More than two colons, non-numeric parts, an empty
    /// string or null all end in the empty catch, giving zero.
    /// </summary>
    private TimeSpan GetDuration(string durationString)
    {
        try
        {
            durationString = durationString.Trim();
            TimeSpan result = default(TimeSpan);
            int columnCount = GetOccurencesCount(":", durationString);
            switch (columnCount)
            {
                case 2:
                    {
                        var vals = durationString.Split(':');
                        return new TimeSpan(Convert.ToInt32(vals[0]), Convert.ToInt32(vals[1]), Convert.ToInt32(vals[2]));
                    }
                case 1:
                    {
                        var vals = durationString.Split(':');
                        return new TimeSpan(0, Convert.ToInt32(vals[0]), Convert.ToInt32(vals[1]));
                    }
                case 0:
                    {
                        return new TimeSpan(0, 0, Convert.ToInt32(durationString));
                    }

                default:
                    throw new Exception();

            }

        }
        catch
        {
        }
        return TimeSpan.FromSeconds(0);
    }
    private int GetOccurencesCount(string needle, string haystack)
    {
        // Counts occurrences by how much the string shrinks when needle is removed. For example,
        // "1:02:03" is 7 characters and 5 without colons, so (7 - 5) / 1 = 2.
        return Convert.ToInt32((haystack.Length - haystack.Replace(needle, string.Empty).Length) / (double)needle.Length);
    }
}
