/*
 * Imports a mobile operator's CSV bill into the host as call records and service charges. Main
 * reads the file, normalizes and splits each row, then routes it on the first column (contract or
 * period headers) or the third column (call and SMS subtypes), and treats remaining rows as
 * service charges. A contract header sets the current number, abonent and DN IDs, and a period
 * header sets the date and clears existing history. Handlers read these fields for every row that
 * follows. The fields are loaded from host properties at the start of Main and written back after
 * the loop, and Init must run first to supply the host, the database helper and the filter lists.
 */
using QuataRo.Tariscope.WebAdministration.Scripts;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Scripts
{
    /// <summary>
    /// Script that turns bill rows into CallModel and ServiceModel objects handed to the host,
    /// creating missing services, abonents and DNs in the database along the way.
    /// </summary>
    public class Ua_Vodafone_2021 : IScript
    {
        /// <summary>
        /// When true, IsIgnoredService returns false at once, so neither the ignored list nor the
        /// call-service list filters anything.
        /// </summary>
        public bool ProcessAllServices = false;
        /// <summary>
        /// Gates all four call and SMS handlers; when false those rows are matched in Main and then
        /// dropped.
        /// </summary>
        public bool ProcessCallDetails = true;
        /// <summary>
        /// When false, service rows whose name starts with an entry of callServices are skipped as
        /// well as the ignored ones.
        /// </summary>
        public bool ProcessCallServices = false;
        /// <summary>
        /// When false, Main skips every row that reaches the service branch.
        /// </summary>
        public bool ProcessServices = true;
        /// <summary>
        /// Chooses how SaveService records a charge: as an Installation call record instead of a
        /// ServiceModel.
        /// </summary>
        public bool ProcessServicesAsCalls = false;
        /// <summary>
        /// Picks RecordTypeEnum.Cost instead of Mobile for every call and SMS record.
        /// </summary>
        public bool TariffCallsCost = false;

        /// <summary>
        /// Host property keys under which the per-contract state is read at the start of Main and
        /// stored at the end.
        /// </summary>
        private const string ABONENT_ID_PARAMETER = "AbonentId";
        private const string CURRENT_DN_PARAMETER = "CurrentDn";
        private const string DN_ID_PARAMETER = "DNID";
        private const string PBX_ID_PARAMETER = "PBXID";
        private const string SERVICE_DATE_PARAMETER = "ServiceDate";
        /// <summary>
        /// Name of the Services row that every imported charge is booked against; GetServiceId
        /// creates it if absent.
        /// </summary>
        private const string SERVICE_NAME = "MTS Services";

        /// <summary>
        /// Name prefixes of summary rows for call totals. The underscores match the text
        /// PrepareCsvRow produces when it replaces ", " in the first field.
        /// </summary>
        private readonly List<string> callServices = new List<string>();

        /// <summary>
        /// Name prefixes of group and total rows that are never stored as services unless
        /// ProcessAllServices is set.
        /// </summary>
        private readonly List<string> ignoredServices = new List<string>();

        /// <summary>
        /// Culture used only for the call date in column 5, so day-first dates parse regardless of
        /// the machine culture.
        /// </summary>
        private CultureInfo culture = CultureInfo.GetCultureInfoByIetfLanguageTag("uk-ua");

        /// <summary>
        /// Abonent of the current contract, set by UpdateContractInfo and copied into each
        /// ServiceModel.
        /// </summary>
        private int abonentID;

        /// <summary>
        /// Phone number of the current contract. Empty means no contract has been resolved, and
        /// Main then skips service rows.
        /// </summary>
        private string currentDN;

        private IScriptDatabaseHelper databaseHelper;

        private int dnId;

        private IScriptHost host;

        private int pbxId;

        /// <summary>
        /// Department that new abonents are placed in, found once per run through the PBX's node.
        /// </summary>
        private int rootDepartment;

        /// <summary>
        /// Billing date from the last period header, used for service records and for DoCleanup.
        /// </summary>
        private DateTime serviceDate;

        /// <summary>
        /// ID of the SERVICE_NAME service, resolved once per run in ReadInitialVariables.
        /// </summary>
        private int serviceId;

        public void Init(IScriptHost host, IScriptDatabaseHelper dbHelper)
        {
            this.host = host;
            this.databaseHelper = dbHelper;

            // Matching uses StartsWith, so each entry also covers longer names with the same
            // prefix. Calling Init again adds duplicates, which changes no result.
            this.ignoredServices.Add("ЗАГАЛОМ ЗА КОНТРАКТОМ");
            this.ignoredServices.Add("ПОСЛУГИ_ НАДАНІ ЗА МЕЖАМИ ПАКЕТА");
            this.ignoredServices.Add("КОНТЕНТ-ПОСЛУГИ");
            this.ignoredServices.Add("НАДАНІ КОНТЕНТ-ПОСЛУГИ");
            this.ignoredServices.Add("ЗАМОВЛЕНІ КОНТЕНТ-ПОСЛУГИ");
            this.ignoredServices.Add("ЗАМОВЛЕНІ ДОДАТКОВІ ПОСЛУГИ ЗА МЕЖАМИ ПАКЕТА");
            this.ignoredServices.Add("ПОСЛУГИ МІЖНАРОДНОГО РОУМІНГУ");
            this.ignoredServices.Add("ЗНИЖКИ");
            this.callServices.Add("Вихідні дзвінки_ SMS_ передача даних");
            this.callServices.Add("Вхідні дзвінки");
        }

        public void Main(object fileName)
        {
            this.ReadInitialVariables();
            // The whole file is loaded in the platform's default encoding, so the Cyrillic
            // literals below match only if the file uses that encoding.
            String[] lines = System.IO.File.ReadAllLines(fileName as string, System.Text.Encoding.Default);
            Int32 lineNumber = 0;
            string currentLine = string.Empty;
            try
            {
                foreach (String line in lines)
                {
                    currentLine = line;
                    lineNumber++;
                    // A cancelled run returns before SaveInitialVariables, so the state fields are
                    // not written back.
                    if (this.host.IsCancelling)
                    {
                        return;
                    }
                    if (String.IsNullOrEmpty(line))
                    {
                        continue;
                    }
                    // Normalization and splitting sit outside the inner try, so a failure here
                    // ends the import through the outer catch. The trailing commas PrepareCsvRow
                    // appends give short rows empty fields for the indexes read below.
                    string lineCorrected = this.PrepareCsvRow(line);
                    string[] columns = CsvHelper.SplitCSV(lineCorrected, ',', '"');
                    try
                    {
                        var recordSubType = columns[2].Trim();
                        // Contract headers are tested before the subtype, so they take priority
                        // even if column 2 happens to match a subtype.
                        if (columns[0].StartsWith("Контракт №"))
                        {
                            this.UpdateContractInfo(columns, this.rootDepartment);
                            continue;
                        }
                        if (recordSubType == "Вхідні дзвінки")
                        {
                            this.SaveIncomingCall(columns);
                            continue;
                        }
                        if (recordSubType == "Вихідні дзвінки")
                        {
                            this.SaveOutgoingCall(columns);
                            continue;
                        }
                        if (recordSubType == "Вихідні повідом.")
                        {
                            this.SaveOutgoingSms(columns);
                            continue;
                        }
                        if (recordSubType == "Вхідні повідом.")
                        {
                            this.SaveIncomingSms(columns);
                            continue;
                        }
                        // Data-session rows are matched only so they fall out before the service
                        // branch and are never stored as charges.
                        if (recordSubType == "GPRS/CDMA з'єд.")
                        {
                            continue;
                        }
                        if (columns[0].StartsWith("Період:"))
                        {
                            // Skips "Період:" and one space (8 characters) and takes the
                            // 10-character date. DateTime.Parse here uses the current culture, not
                            // the uk-UA field.
                            this.serviceDate = DateTime.Parse(columns[0].Substring(8, 10).Trim());
                            // Clears charges already stored for this service on the new date
                            // before the rows of this period are added.
                            this.DoCleanup(this.serviceId, this.serviceDate);
                            continue;
                        }
                        if (columns[0].StartsWith("Розрахунковий період:"))
                        {
                            // Same as above for "Розрахунковий період:", whose prefix plus space
                            // is 22 characters.
                            this.serviceDate = DateTime.Parse(columns[0].Substring(22, 10).Trim());
                            this.DoCleanup(this.serviceId, this.serviceDate);
                            continue;
                        }
                        // Service rows need a resolved contract number, and tariff package lines
                        // are never treated as charges.
                        if (!this.ProcessServices || String.IsNullOrEmpty(this.currentDN) || columns[0].StartsWith("Тарифний Пакет"))
                        {
                            continue;
                        }
                        this.SaveService(columns);
                    }
                    catch (Exception ex)
                    {
                        // A bad row is logged and skipped, and the loop moves on to the next line.
                        Logger.Info($"Import exception: {ex.Message} \n {ex.StackTrace}");
                    }
                }
            }
            catch (Exception ex)
            {
                // Wraps the failure with the line number and raw text so the offending input can
                // be found.
                throw new Exception($"Exception in line:{lineNumber} {currentLine}",ex);
            }

            this.SaveInitialVariables();
        }

        /// <summary>
        /// Returns true for rows that must not become service charges. The ignored list always
        /// applies and the call-service list applies only when ProcessCallServices is false, both
        /// via case-insensitive prefix match. For example, "Вхідні дзвінки" is skipped by default
        /// but kept once ProcessCallServices is true.
        /// </summary>
        private bool IsIgnoredService(String serviceName)
        {
            if (this.ProcessAllServices)
            {
                return false;
            }

            foreach (string ignoredService in this.ignoredServices)
            {
                if (serviceName.StartsWith(ignoredService, StringComparison.CurrentCultureIgnoreCase))
                {
                    return true;
                }
            }
            if (!this.ProcessCallServices)
            {
                foreach (string callService in this.callServices)
                {
                    if (serviceName.StartsWith(callService, StringComparison.CurrentCultureIgnoreCase))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the ID of the service with this name, creating it through ab_mc_serviceadd with
        /// period 0 when the SELECT finds none. The new ID is read from the command's first
        /// parameter. The reader's using block closes it before the insert runs on the same
        /// connection.
        /// </summary>
        private int GetServiceId(string serviceName)
        {
            using (IDbConnection connection = this.databaseHelper.GetConnection())
            {
                DbCommand query = this.databaseHelper.GetQuery("SELECT ID FROM Services WHERE Name=@name", connection);
                this.databaseHelper.AddParameter("@name", serviceName, query);
                using (IDataReader reader = query.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        return reader.GetInt32(0);
                    }
                }

                query = this.databaseHelper.GetCommand("ab_mc_serviceadd", connection, true);
                query.Parameters["@name"].Value = serviceName;
                query.Parameters["@period"].Value = 0;
                query.ExecuteNonQuery();
                return (int)query.Parameters[0].Value;
            }
        }

        /// <summary>
        /// Resolves the PBX named by the PBXID host property to its NodeId, then the root
        /// department of that node. nodeId stays 0 when the PBX row is missing, and the method
        /// returns 0 when no department row is found.
        /// </summary>
        private int GetRootDepartment()
        {
            int nodeId = 0;

            using (IDbConnection connection = this.databaseHelper.GetConnection())
            {
                DbCommand query = this.databaseHelper.GetCommand("ab_mc_pbxdetails", connection, true);
                query.Parameters["@id"].Value = this.host.GetProperty(PBX_ID_PARAMETER, null);
                using (IDataReader reader = query.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        nodeId = (int)reader["NodeId"];
                    }
                }

                query = this.databaseHelper.GetCommand("ab_mc_departmentroot", connection, true);
                query.Parameters["@nodeid"].Value = nodeId;
                using (IDataReader reader = query.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        return (int)reader["ID"];
                    }
                    return 0;
                }
            }
        }

        /// <summary>
        /// Converts "h:m:s", "m:s" or plain seconds by counting colons. For example, "1:02:03"
        /// gives 2 colons and 3723 seconds, "02:30" gives 150 seconds and "45" gives 45. More
        /// colons, an empty string or a non-numeric part yield TimeSpan.Zero through the catch.
        /// </summary>
        private TimeSpan GetDuration(string durationString)
        {
            try
            {
                durationString = durationString.Trim();
                int valuesCount = this.GetOccurencesCount(":", durationString);
                switch (valuesCount)
                {
                    case 2:
                        {
                            string[] timeParts = durationString.Split(':');
                            return new TimeSpan(int.Parse(timeParts[0]), int.Parse(timeParts[1]), int.Parse(timeParts[2]));
                        }
                    case 1:
                        {
                            string[] timeParts = durationString.Split(':');
                            return new TimeSpan(0, int.Parse(timeParts[0]), int.Parse(timeParts[1]));
                        }
                    case 0:
                        return new TimeSpan(0, 0, int.Parse(durationString));
                    default:
                        throw new Exception();
                }
            }
            catch
            {
                return TimeSpan.Zero;
            }
        }

        /// <summary>
        /// Asks ab_mc_dnidbydn for the DN record of this number under the abonent and returns the
        /// first parameter's value.
        /// </summary>
        private int GetDNIDByDN(int abonentId, string dn)
        {
            using (IDbConnection connection = this.databaseHelper.GetConnection())
            {
                DbCommand query = this.databaseHelper.GetCommand("ab_mc_dnidbydn", connection, true);
                query.Parameters["@abonentid"].Value = abonentId;
                query.Parameters["@dn"].Value = dn;
                query.ExecuteNonQuery();
                return (int)query.Parameters[0].Value;
            }
        }

        /// <summary>
        /// Finds the abonent owning this number or creates one. A new abonent gets the number as
        /// its last name, goes into the root department, and has the number added as its DN.
        /// </summary>
        private int GetAbonentByDn(string dn, int rootDepartment)
        {
            using (IDbConnection connection = this.databaseHelper.GetConnection())
            {
                DbCommand command = this.databaseHelper.GetCommand("ab_mc_abonentsearch2", connection, true);
                this.databaseHelper.SetParameter("@dn", dn, command);
                using (IDataReader reader = command.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        return (int)reader["ID"];
                    }

                    // The reader must be closed before further commands run on this connection;
                    // the using block alone would close it only after the inserts.
                    reader.Close();
                    command = this.databaseHelper.GetCommand("ab_mc_abonentadd", connection, true);
                    this.databaseHelper.SetParameter("@lastname", dn, command);
                    this.databaseHelper.SetParameter("@departmentid", rootDepartment, command);
                    command.ExecuteNonQuery();
                    int abonentId = (int)this.databaseHelper.GetParameter(0, command);
                    command = this.databaseHelper.GetCommand("ab_mc_dnadd", connection, true);
                    command.Parameters["@abonentid"].Value = abonentId;
                    command.Parameters["@dn"].Value = dn;
                    command.ExecuteNonQuery();
                    return abonentId;
                }
            }
        }

        /// <summary>
        /// Counts occurrences by how much shorter the text gets when they are removed. For
        /// "1:02:03" the length falls from 7 to 5, and 2 / 1 gives 2.
        /// </summary>
        private int GetOccurencesCount(string needle, string haystack)
        {
            return (haystack.Length - haystack.Replace(needle, string.Empty).Length) / needle.Length;
        }

        /// <summary>
        /// Persists the per-contract state so the next run can pick it up. serviceId and
        /// rootDepartment are not saved because ReadInitialVariables looks them up again.
        /// </summary>
        private void SaveInitialVariables()
        {
            this.host.SetProperty(SERVICE_DATE_PARAMETER, this.serviceDate);
            this.host.SetProperty(ABONENT_ID_PARAMETER, this.abonentID);
            this.host.SetProperty(DN_ID_PARAMETER, this.dnId);
            this.host.SetProperty(CURRENT_DN_PARAMETER, this.currentDN);
        }

        /// <summary>
        /// The two database lookups come first. The rest falls back to today, zero IDs and an empty
        /// number when the host has no stored value.
        /// </summary>
        private void ReadInitialVariables()
        {
            this.serviceId = this.GetServiceId(SERVICE_NAME);
            this.rootDepartment = this.GetRootDepartment();
            this.serviceDate = (DateTime)this.host.GetProperty(SERVICE_DATE_PARAMETER, DateTime.Now);
            this.abonentID = (int)this.host.GetProperty(ABONENT_ID_PARAMETER, 0);
            this.dnId = (int)this.host.GetProperty(DN_ID_PARAMETER, 0);
            this.currentDN = this.host.GetProperty(CURRENT_DN_PARAMETER, string.Empty).ToString();
            this.pbxId = (int)this.host.GetProperty(PBX_ID_PARAMETER, null);
        }

        /// <summary>
        /// The name is in column 0 and the cost in column 3, or in column 1 when column 3 is empty
        /// and column 1 is a number. For example, "Вартість послуги: X" with column 1 "12.50" and
        /// an empty column 3 gives the name "X" and cost 12.50. If both are empty, Parse throws and
        /// Main logs and skips the row.
        /// </summary>
        private void SaveService(string[] columns)
        {
            string serviceName = columns[0];
            string serviceCostString = columns[3];

            decimal amount;
            if (serviceCostString == string.Empty && decimal.TryParse(columns[1], NumberStyles.Number, CultureInfo.InvariantCulture,out amount))
            {
                serviceCostString = columns[1];
            }

            // The invariant culture means the dot is the decimal separator.
            decimal serviceCost = decimal.Parse(serviceCostString, NumberStyles.Number, CultureInfo.InvariantCulture);
            serviceName = serviceName.Replace("Вартість послуги", "")
                .Replace(":", "")
                .Trim();
            // Rows with an empty name, an ignored name or a zero cost produce nothing.
            if (serviceName.Length <= 0 || this.IsIgnoredService(serviceName) || serviceCostString.Length <= 0 ||
                serviceCost == decimal.Zero)
            {
                return;
            }

            if (this.ProcessServicesAsCalls)
            {
                // As a call, the charge is dated on the billing date with zero duration.
                // Terminator is "SERVICE" and the service name goes into DialNumber.
                CallModel callModel = new CallModel
                {
                    RecordType = RecordTypeEnum.Installation,
                    CallDuration = 0,
                    CallDateTime = this.serviceDate,
                    Originator = this.currentDN,
                    Terminator = "SERVICE",
                    DialNumber = serviceName,
                    CLID = string.Empty,
                    Cost = serviceCost
                };
                this.host.AddCall(callModel);
            }
            else
            {
                // As a service, the charge is booked against the SERVICE_NAME service for the
                // current abonent and DN.
                ServiceModel serviceModel = new ServiceModel
                {
                    ServiceId = this.serviceId,
                    AbonentId = this.abonentID,
                    DNId = this.dnId,
                    ServiceDate = this.serviceDate,
                    Cost = serviceCost,
                    ServiceDescription = serviceName
                };
                this.host.AddService(serviceModel);
            }
        }

        /// <summary>
        /// Deletes AccountHistory rows dated serviceDate that belong to any AbonentServices entry
        /// of this service. This applies to all abonents, not just the current contract.
        /// </summary>
        private void DoCleanup(int serviceId, DateTime serviceDate)
        {
            using (IDbConnection connection = this.databaseHelper.GetConnection())
            {
                DbCommand query = this.databaseHelper.GetQuery("DELETE FROM AccountHistory WHERE RecDate=@servicedate AND ServiceID IN (SELECT ID FROM AbonentServices WHERE ServiceID=@serviceid)",
                    connection);
                this.databaseHelper.AddParameter("@servicedate", serviceDate, query);
                this.databaseHelper.AddParameter("@serviceid", serviceId, query);
                query.CommandType = CommandType.Text;
                query.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Shared column layout of the call and SMS rows: 4 other party, 5 date (uk-UA), 6 time of
        /// day, 7 duration, 9 cost. An incoming SMS runs from the placeholder "L000000" to the
        /// current number and keeps the sender in CLID.
        /// </summary>
        private void SaveIncomingSms(string[] columns)
        {
            if (!this.ProcessCallDetails)
            {
                return;
            }
            string subscriber = columns[4].Trim();
            DateTime date =
                DateTime.Parse(columns[5], this.culture)
                    .Add(TimeSpan.Parse(columns[6]));
            TimeSpan duration = this.GetDuration(columns[7]);
            decimal cost = decimal.Parse(columns[9], NumberStyles.Number, CultureInfo.InvariantCulture);

            CallModel callModel = new CallModel();
            if (this.TariffCallsCost)
            {
                callModel.RecordType = RecordTypeEnum.Cost;
            }
            else
            {
                callModel.RecordType = RecordTypeEnum.Mobile;
            }

            callModel.CallDuration = (int)duration.TotalSeconds;
            callModel.CallDateTime = date;
            callModel.Originator = "L000000";
            callModel.Terminator = this.currentDN;
            callModel.DialNumber = "";
            callModel.CLID = subscriber;
            callModel.Cost = cost;
            // Only the two SMS handlers set CallType 13; the call handlers leave it at its
            // default.
            callModel.CallType = 13;

            this.host.AddCall(callModel);
        }

        /// <summary>
        /// Outgoing SMS runs from the current number to the placeholder, with the recipient as
        /// DialNumber.
        /// </summary>
        private void SaveOutgoingSms(string[] columns)
        {
            if (!this.ProcessCallDetails)
            {
                return;
            }

            string subscriber = columns[4].Trim();
            DateTime date =
                DateTime.Parse(columns[5], this.culture)
                    .Add(TimeSpan.Parse(columns[6]));
            TimeSpan duration = this.GetDuration(columns[7]);
            decimal cost = decimal.Parse(columns[9], NumberStyles.Number, CultureInfo.InvariantCulture);

            CallModel callModel = new CallModel();
            if (this.TariffCallsCost)
            {
                callModel.RecordType = RecordTypeEnum.Cost;
            }
            else
            {
                callModel.RecordType = RecordTypeEnum.Mobile;
            }

            callModel.CallDuration = (int)duration.TotalSeconds;
            callModel.CallDateTime = date;
            callModel.Originator = this.currentDN;
            callModel.Terminator = "L000000";
            callModel.DialNumber = subscriber;
            callModel.CLID = "";
            callModel.Cost = cost;
            callModel.CallType = 13;

            this.host.AddCall(callModel);
        }

        /// <summary>
        /// Incoming call runs from the placeholder to the current number, with the caller in CLID.
        /// </summary>
        private void SaveIncomingCall(string[] columns)
        {
            if (!this.ProcessCallDetails)
            {
                return;
            }
            string subscriber = columns[4].Trim();
            DateTime date =
                DateTime.Parse(columns[5], this.culture)
                    .Add(TimeSpan.Parse(columns[6]));
            TimeSpan duration = this.GetDuration(columns[7]);
            decimal cost = decimal.Parse(columns[9], NumberStyles.Number, CultureInfo.InvariantCulture);

            CallModel callModel = new CallModel();
            if (this.TariffCallsCost)
            {
                callModel.RecordType = RecordTypeEnum.Cost;
            }
            else
            {
                callModel.RecordType = RecordTypeEnum.Mobile;
            }

            callModel.CallDuration = (int)duration.TotalSeconds;
            callModel.CallDateTime = date;
            callModel.Originator = "L000000";
            callModel.Terminator = this.currentDN;
            callModel.DialNumber = "";
            callModel.CLID = subscriber;
            callModel.Cost = cost;

            this.host.AddCall(callModel);
        }

        /// <summary>
        /// Outgoing call runs from the current number to the placeholder, with the dialed number in
        /// DialNumber.
        /// </summary>
        private void SaveOutgoingCall(string[] columns)
        {
            if (!this.ProcessCallDetails)
            {
                return;
            }

            string number = columns[4].Trim();
            DateTime date =
                DateTime.Parse(columns[5], this.culture)
                    .Add(TimeSpan.Parse(columns[6]));
            TimeSpan duration = this.GetDuration(columns[7]);
            decimal cost = decimal.Parse(columns[9], NumberStyles.Number, CultureInfo.InvariantCulture);

            CallModel callModel = new CallModel();
            if (this.TariffCallsCost)
            {
                callModel.RecordType = RecordTypeEnum.Cost;
            }
            else
            {
                callModel.RecordType = RecordTypeEnum.Mobile;
            }

            callModel.CallDuration = (int)duration.TotalSeconds;
            callModel.CallDateTime = date;
            callModel.Originator = this.currentDN;
            callModel.Terminator = "L000000";
            callModel.DialNumber = number;
            callModel.CLID = "";
            callModel.Cost = cost;

            this.host.AddCall(callModel);
        }

        /// <summary>
        /// Sets the current number from a contract header. Text after "Номер телефону:" (15
        /// characters) is used when that label is present; otherwise everything after "Контракт №"
        /// (10 characters) is used. For example, "Контракт №X Номер телефону: N" gives "N".
        /// </summary>
        private void UpdateContractInfo(String[] columns, int rootDepartment)
        {
            this.currentDN = string.Empty;
            int dnIndex =
                columns[0].IndexOf("Номер телефону:", StringComparison.Ordinal);
            if (dnIndex > 0)
            {
                this.currentDN = columns[0]
                                     .Substring(dnIndex + 15,
                                         columns[0].Length - dnIndex - 15)
                                     .Trim();
            }
            else
            {
                this.currentDN = columns[0]
                                     .Substring(10, columns[0].Length - 10)
                                     .Trim();
            }

            // With no number found, abonentID and dnId keep the previous contract's values, but
            // Main skips service rows while currentDN is empty.
            if (this.currentDN.Length > 0)
            {
                this.abonentID = this.GetAbonentByDn(this.currentDN, rootDepartment);
                this.dnId = this.GetDNIDByDN(this.abonentID, this.currentDN);
            }
        }

        /// <summary>
        /// Strips semicolons and doubled quotes, then turns each ", " before the first real
        /// separator (a comma not followed by a space) into "_ ". For example, "Вихідні дзвінки,
        /// SMS, передача даних,0.00" becomes "Вихідні дзвінки_ SMS_ передача даних,0.00". Text from
        /// that separator on is copied unchanged.
        /// </summary>
        private string PrepareCsvRow(string line)
        {
            line = line.Replace(";", string.Empty).Replace("\"\"","");
            var line3 = new System.Text.StringBuilder();
            int i = 0;
            while (i < line.Length)
            {
                // A comma in the last position is not a separator candidate and is copied as an
                // ordinary character.
                if (line[i] == ',' && i < line.Length - 1)
                {
                    if (line[i + 1] != ' ')
                    {
                        line3.Append(line.Substring(i, line.Length - i));
                        break;
                    }
                    line3.Append('_');
                }
                else
                {
                    line3.Append(line[i]);
                }
                i++;
            }

            line = line3.ToString();
            // Removes one quote at each end when the whole row is wrapped in quotes: the first
            // Substring drops the leading quote and the second drops the trailing one.
            if (line.StartsWith("\"") && line.EndsWith("\""))
            {
                line = line.Substring(1, line.Length - 1);
                line = line.Substring(0, line.Length - 1);
            }
            // Pads with empty fields so rows with few columns still have entries at the indexes
            // Main reads.
            line = line + ",,,,,";
            return line;
        }
    }
}
