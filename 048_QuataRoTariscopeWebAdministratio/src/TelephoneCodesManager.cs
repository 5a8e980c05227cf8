/*
 * Manages telephone codes for the web administration pages. It builds paged, searchable and
 * sortable SQL text for the code grid, loads codes through the DAL, and adds, edits, deletes,
 * re-parents and assigns tariffs to codes. Each public operation opens its own connection from the
 * settings, hands it to a DAL instance and disposes it before returning. Operations on several
 * items take a comma-separated ID string that Separate turns into integers. Sort state lives in
 * the cookie-backed base: SetSort writes it, and BuildQuery reads it back through GetColumnToSort
 * and IsAsc.
 */
using Microsoft.Data.SqlClient;
using Microsoft.AspNetCore.Http;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class TelephoneCodesManager : CookieBase<TelephoneCodeInfo>
    {
        /// <summary>
        /// Slots are {0} TOP, {1} locale for the translation join, {2} extra join, {3} search
        /// filter, {4} ORDER BY, {5} OFFSET/FETCH and {6} OPTION. ISNULL falls back to the base
        /// name when no translation exists for the locale, and codes starting with 'k' are
        /// excluded.
        /// </summary>
        private const string SQL_COMMON_CODES = @"SELECT {0} ISNULL(TS.String, T.Name) AS [Name], T.Code, T.FromDate, T.ToDate, T.ID FROM TelephoneCodes AS T LEFT JOIN TelephoneCodeStrings AS TS ON TS.CodeID = T.ID AND TS.Lang = '{1}' {2} WHERE T.Code NOT LIKE 'k%' {3} {4} {5} {6}";
        /// <summary>
        /// Same layout with the provider ID in {3}, so the later slots shift by one. The left joins
        /// keep codes that have no provider settings, with null rate, call type and category.
        /// </summary>
        private const string SQL_PROVIDER_CODES = @"SELECT {0} ISNULL(TS.String, T.Name) AS [Name], T.Code, TR.[Name] as RateName, TCS.CallType,  C.[Name] as CategoryName, T.ID FROM TelephoneCodes AS T LEFT JOIN TelephoneCodeStrings AS TS ON TS.CodeID = T.ID AND TS.Lang = '{1}' {2} LEFT JOIN TelephoneCodeSettings as TCS ON TCS.CodeID=T.ID AND TCS.CallProviderID={3} LEFT JOIN Tarifs as TR ON TR.ID=TCS.TariffID LEFT JOIN Categories as C ON C.ID=TCS.CategoryID WHERE T.Code NOT LIKE 'k%' {4} {5} {6} {7}";
        /// <summary>
        /// {0} is the new parent ID and {1} is the code being moved.
        /// </summary>
        private const string UPDATE_PARENT = "UPDATE TelephoneCodes SET ParentId={0} WHERE ID={1}";

        /// <summary>
        /// A code counts as local only when both its ParentId equals this value and its AreaCode
        /// equals LOCAL_CODE_AREA. Local codes are stored with a leading "0".
        /// </summary>
        private const int LOCAL_CODE_PARENT_ID = 10;
        private const int LOCAL_CODE_AREA = 0;

        /// <summary>
        /// Set by SetSort, and emptied when a third click on the same column turns sorting off.
        /// </summary>
        public string CurrentSortColumnName { get; private set; }
        
        public TelephoneCodesManager() : base("TelephoneCodes")
        {

        }

        public List<TelephoneCodeInfo> Load()
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.TelephoneCodes.Instance(cn).LoadParent();
            }
        }

        /// <summary>
        /// ProviderID 0 selects common children and any other value selects provider children. Here
        /// a negative ID takes the provider branch, whereas BuildQuery treats it as common. Both
        /// branches sort by Name, descending.
        /// </summary>
        public List<TelephoneCodeInfo> Load(int ID, int ProviderID = 0)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return ProviderID == 0 ? 
                    DAL.TelephoneCodes.Instance(cn).LoadChildCommon(ID).OrderByDescending(x => x.Name).ToList() :
                    DAL.TelephoneCodes.Instance(cn).LoadChildProvider(ID, ProviderID).OrderByDescending(x => x.Name).ToList();
            }
        }

        public List<TelephoneCodeInfo> Load(string SQLQuery)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                // The provider flag is inferred from the text: only SQL_PROVIDER_CODES contains
                // "TCS.CallProviderID". A query from BuildQuery with ProviderID > 0 is therefore
                // read with the provider columns.
                return DAL.TelephoneCodes.Instance(cn).LoadWithQuery(SQLQuery, (SQLQuery.Contains("TCS.CallProviderID")));
            }
        }

        /// <summary>
        /// The first page uses TOP and later pages use OFFSET/FETCH. For example, OFFSET 0 with
        /// FETCH 50 gives "TOP 50", while OFFSET 100 gives "OFFSET 100 ROWS FETCH NEXT 50 ROWS
        /// ONLY". OFFSET requires an ORDER BY, and one is always emitted.
        /// </summary>
        public string BuildQuery(string Locale, string Search, int OFFSET, int FETCH, int ProviderID)
        {
            // The locale is placed inside a quoted literal, so single quotes are doubled.
            Locale = Locale?.Replace("'", "''");
            var TOP = OFFSET == 0 ? $"TOP {FETCH}" : string.Empty;
            var COLUMN = GetColumnToSort(ProviderID);
            // Closing brackets are doubled so the column name stays within the bracketed
            // identifier. With no usable column, rows fall back to ordering by T.ID.
            var ORDER_BY = string.IsNullOrWhiteSpace(COLUMN) ? "ORDER BY T.ID" : string.Concat("ORDER BY [", COLUMN.Replace("]", "]]"), "] ", IsAsc ? "ASC" : "DESC");
            var OFFSET_FETCH = OFFSET == 0 ? string.Empty : $"OFFSET {OFFSET} ROWS FETCH NEXT {FETCH} ROWS ONLY";
            // Asks the optimizer to favour returning the first FETCH rows quickly.
            var OPTION = $"OPTION (FAST {FETCH})";
            var ADDITIONAL_INNER_JOIN = string.Empty;
            var ADDITIONAL_WHERE = string.Empty;

            if (!string.IsNullOrWhiteSpace(Search))
            {
                // A leading "L" marks a local-code search. It is stripped, and "0" is prefixed to
                // code patterns to match how local codes are stored. For example, "L12*" becomes
                // "AND T.Code LIKE '012%'".
                var local = Search.StartsWith("L");

                if (local) Search = Search.Substring(1);

                Search = Search.Replace("'", "''");

                if (Search.Contains("*"))
                {
                    ADDITIONAL_WHERE = string.Concat("AND T.Code LIKE '", (local ? "0" : ""), Search.Replace("*", "%"), "'");
                }
                else
                {
                    // A numeric search means an exact code match. Parsing drops leading zeros, so
                    // "007" matches code '7' and "L5" matches '05'. Any other text is a substring
                    // search on the displayed name.
                    if (int.TryParse(Search, out var num))
                        ADDITIONAL_WHERE = $"AND T.Code = '{(local ? "0" : "")}{num}'";
                    else
                        ADDITIONAL_WHERE = string.Concat("AND ISNULL(TS.String, T.Name) LIKE '%", Search, "%'");
                }
            }

            if (ProviderID <= 0)
            {
                return string.Format(SQL_COMMON_CODES, TOP, Locale, ADDITIONAL_INNER_JOIN, ADDITIONAL_WHERE, ORDER_BY, OFFSET_FETCH, OPTION);
            }
            else
            {
                return string.Format(SQL_PROVIDER_CODES, TOP, Locale, ADDITIONAL_INNER_JOIN, ProviderID, ADDITIONAL_WHERE, ORDER_BY, OFFSET_FETCH, OPTION);
            }
        }

        /// <summary>
        /// Drops sort columns missing from the selected template: provider results have no
        /// FromDate, ToDate or ID, and common results have no RateName, CategoryName or CallType.
        /// "undefined" is treated as no column. An empty result makes BuildQuery order by T.ID.
        /// </summary>
        public string GetColumnToSort(int ProviderID)
        {
            if (ProviderID > 0)
            {
                if (SortColumnName == "FromDate") return string.Empty;
                if (SortColumnName == "ToDate") return string.Empty;
                if (SortColumnName == "ID") return string.Empty;
            }

            if (ProviderID <= 0)
            {
                if (SortColumnName == "RateName") return string.Empty;
                if (SortColumnName == "CategoryName") return string.Empty;
                if (SortColumnName == "CallType") return string.Empty;
            }

            if (SortColumnName != "undefined") return SortColumnName;

            return string.Empty;
        }

        /// <summary>
        /// Keyed by category ID. Dictionary.Add throws if two categories share an ID.
        /// </summary>
        public Dictionary<int, string> LoadCategories()
        {
            var LIST = new Dictionary<int, string>();
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var CAT in Categories.Instance(cn).Load())
                {
                    LIST.Add(CAT.ID, CAT.Name);
                }
            }
            return LIST;
        }

        public List<Tarif> GetTariffs(int ProviderID)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return Tarifs.Instance(cn).Load(ProviderID);
            }
        }

        /// <summary>
        /// Saves the same tariff, category and call type for each parsed ID, then clears the
        /// telephone cache once after the loop. The cache is cleared even when no ID parsed.
        /// </summary>
        public void SetTariff(string IDs, int TariffID, int ProviderID, int CategoryID, int CallType, bool ToAll)
        {
            var LIST = Separate(IDs);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);
                foreach (var ID in LIST)
                {
                    DAL.SaveTarif(ID, ProviderID, TariffID, CategoryID, CallType, ToAll);
                }

                DAL.ClearTelephonesCache();
            }
        }

        public TelephoneCodeTarif GetTariff(int CodeID, int ProviderID)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.TelephoneCodes.Instance(cn).GetTarifForCode(CodeID, ProviderID);
            }
        }

        /// <summary>
        /// Deletes the provider's tariff for each parsed ID, then clears the cache once.
        /// </summary>
        public void DeleteTariff(int ProviderID, string IDs, bool ToAll)
        {
            var LIST = Separate(IDs);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                foreach (var ID in LIST)
                {
                    DAL.DeleteTariff(ProviderID, ID, ToAll);
                }

                DAL.ClearTelephonesCache();
            }
        }

        /// <summary>
        /// With AutoFit, ID is replaced by -1 before reaching AddCode. Brackets are appended as
        /// "Name (Brackets)". Non-local codes take their area from the first digit, so "495" gives
        /// area 4; int.Parse throws on an empty code or a non-digit first character.
        /// </summary>
        public int AddNewCode(int ID, string Name, string Brackets, string Code, DateTime From, DateTime To, bool AutoFit, bool ForAll, bool IsLocal)
        {
            if (AutoFit) ID = -1;
            if (!string.IsNullOrWhiteSpace(Brackets))
            {
                Name = $"{Name} ({Brackets})";
            }

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                var newID = 0;
                if (IsLocal)
                {
                    newID = DAL.AddCode(ID, Name, $"0{Code}", From, To, LOCAL_CODE_AREA);
                }
                else
                {
                    newID = DAL.AddCode(ID, Name, Code, From, To, int.Parse(Code[0].ToString()));
                }

                // ForAll writes the name under every configured server culture. Otherwise only the
                // culture in the WebCulture property gets the name.
                if (ForAll)
                {
                    foreach (var CULT in TariscopeSettings.Server.Cultures)
                    {
                        DAL.AddLanguageString(newID, CULT, Name);
                    }
                }
                else
                {
                    DAL.AddLanguageString(newID, GetWebCulture(cn), Name);
                }

                // Rebuilt after the insert, and before the new ID is returned.
                DAL.RebuildLenghtStorage();
                return newID;
            }
        }

        /// <summary>
        /// Each parsed ID is deleted separately, and the storage is rebuilt once at the end.
        /// </summary>
        public void DeleteCode(string IDs)
        {
            var LIST = Separate(IDs);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                foreach (var ID in LIST)
                {
                    DAL.DeleteCode(ID);
                }

                DAL.RebuildLenghtStorage();
            }
        }

        /// <summary>
        /// Returns an empty model when the code is not found.
        /// </summary>
        public ProviderTelephoneCodeModel GetCodeInfo(int ID)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var code = DAL.TelephoneCodes.Instance(cn).GetCode(ID);
                if (code == null) return new ProviderTelephoneCodeModel();
                var model = new ProviderTelephoneCodeModel
                {
                    Code = code.Code,
                    From = code.FromDate,
                    To = code.ToDate,
                    IsLocal = code.ParentId == LOCAL_CODE_PARENT_ID && code.AreaCode == LOCAL_CODE_AREA
                };

                // The greedy first group splits at the last parenthesised part. "Paris (mobile)"
                // gives "Paris" and "mobile", while "A (B) (C)" gives "A (B)" and "C".
                var regex = new Regex(@"(.+)[(](.+)[)]");
                var mts = regex.Matches(code.Name);

                if (mts.Count > 0)
                {
                    model.Name = mts[0].Groups[1].Value.TrimEnd(' ');
                    model.BracketsText = mts[0].Groups[2].Value;
                }
                else
                {
                    model.Name = code.Name;
                }
                return model;
            }
        }

        public TelephoneCodeInfo GetCodeInfoNative(int ID)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.TelephoneCodes.Instance(cn).GetCode(ID);
            }
        }

        /// <summary>
        /// Language strings are written first, then the stored code is compared with the requested
        /// local flag.
        /// </summary>
        public TelephoneCodesUpdateResult UpdateCode(int ID, string Name, string Brackets, string Code, DateTime From, DateTime To, bool ForAll, bool IsLocal)
        {
            if (!string.IsNullOrWhiteSpace(Brackets))
            {
                Name = $"{Name} ({Brackets})";
            }

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                if (ForAll)
                {
                    foreach (var CULT in TariscopeSettings.Server.Cultures)
                    {
                        DAL.AddLanguageString(ID, CULT, Name);
                    }
                }
                else
                {
                    DAL.AddLanguageString(ID, GetWebCulture(cn), Name);
                }

                var code = DAL.GetCode(ID);

                var result = TelephoneCodesUpdateResult.Failed;

                // When the local flag changes, the code is deleted and recreated through
                // AddNewCode with AutoFit, so the old ID goes to AddCode as -1. That call opens
                // its own connection, writes the language strings again and rebuilds storage.
                // Recreated is reported only for a positive new ID.
                if ((code.AreaCode == LOCAL_CODE_AREA && code.ParentId == LOCAL_CODE_PARENT_ID) != IsLocal)
                {
                    DAL.DeleteCode(ID);
                    // Name already contains the bracket text, so no brackets are passed to
                    // AddNewCode.
                    if (AddNewCode(
                        ID, 
                        Name, 
                        string.Empty,
                        Code, 
                        From, 
                        To, 
                        true, 
                        ForAll,
                        IsLocal) > 0)
                    {
                        result = TelephoneCodesUpdateResult.Recreated;                        
                    }
                }
                else if (DAL.Save(ID, Name,IsLocal ? $"0{Code}" : Code, From, To))
                {
                    result = TelephoneCodesUpdateResult.Updated;
                }

                DAL.RebuildLenghtStorage();
                return result;
            }
        }

        /// <summary>
        /// Bulk edit. A blank Name or Brackets keeps each code's current value, so "Paris (mobile)"
        /// edited with Brackets "fixed" becomes "Paris (fixed)". GetCodeInfo opens a separate
        /// connection for every ID.
        /// </summary>
        public void UpdateCode(string IDs, string Name, string Brackets, DateTime From, DateTime To, bool ForAll)
        {
            var LIST = Separate(IDs);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                // Dates with a year before 1800, such as default(DateTime), are passed to
                // SaveMulti as null.
                DateTime? fromDate = From.Year < 1800 ? null : (DateTime?)From;
                DateTime? toDate = To.Year < 1800 ? null : (DateTime?)To;

                foreach (var id in LIST)
                {
                    var code = GetCodeInfo(id);
                    var codeName = code.Name;
                    var codeBrackets = code.BracketsText;

                    if (!string.IsNullOrWhiteSpace(Name))
                    {
                        codeName = Name;
                    }
                    if (!string.IsNullOrWhiteSpace(Brackets))
                    {
                        codeBrackets = Brackets;
                    }

                    var fullName = string.IsNullOrWhiteSpace(codeBrackets) ? codeName : $"{codeName} ({codeBrackets})";

                    DAL.SaveMulti(id, fullName, fromDate, toDate);

                    if (ForAll)
                    {
                        foreach (var CULT in TariscopeSettings.Server.Cultures)
                        {
                            DAL.AddLanguageString(id, CULT, fullName);
                        }
                    }
                    else
                    {
                        DAL.AddLanguageString(id, GetWebCulture(cn), fullName);
                    }
                }

                DAL.RebuildLenghtStorage();
            }
        }

        /// <summary>
        /// Returns false only when an explicit parent is missing or is among the codes being moved.
        /// Codes that cannot be found are skipped.
        /// </summary>
        public bool MoveCodes(string Parent, string IDs)
        {
            var LIST = Separate(IDs);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var DAL = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                // "-1" moves each code under the code whose ID equals its AreaCode. A code is
                // skipped when that parent is also in the list.
                if (Parent == "-1")
                {
                    foreach (var id in LIST)
                    {
                        var current = DAL.GetCode(id);
                        if (current != null)
                        {
                            var parent = DAL.GetCode(current.AreaCode);
                            if (parent != null)
                            {
                                if (LIST.Contains(parent.ID)) continue;

                                using (var exec = MSSQL.NewQuery(cn, String.Format(UPDATE_PARENT, parent.ID, current.ID)))
                                {
                                    exec.ExecuteScalar();
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Looked up by the Parent string as given.
                    var parent = DAL.GetCode(Parent);
                    if (parent == null) return false;
                    if (LIST.Contains(parent.ID)) return false;

                    foreach (var id in LIST)
                    {
                        var code = DAL.GetCode(id);
                        if (code != null)
                        {
                            using (var exec = MSSQL.NewQuery(cn, String.Format(UPDATE_PARENT, parent.ID, code.ID)))
                            {
                                exec.ExecuteScalar();
                            }
                        }

                    }
                }
            }


            return true;
        }

        /// <summary>
        /// Opens its own connection to read the WebCulture property. The overload below reuses a
        /// connection the caller already holds open.
        /// </summary>
        public string GetWebCulture()
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                return Properties.GetProperty(cn, "WebCulture");
            }
        }

        public string GetWebCulture(SqlConnection cn)
        {            
            return Properties.GetProperty(cn, "WebCulture");
        }

        /// <summary>
        /// Marked obsolete with error set to true, so any call fails to compile.
        /// </summary>
        [Obsolete("Dont use this method.", true)]
        public override void InitColumns() { Columns = new Dictionary<string, bool>(); }

        [Obsolete("Dont use this method.", true)]
        public override List<TelephoneCodeInfo> Sort(List<TelephoneCodeInfo> list) { throw new NotSupportedException();  }

        /// <summary>
        /// Clicks cycle through states. A new column starts ascending. The same column
        /// (case-insensitive) switches from ascending to descending, then from descending to
        /// unsorted by emptying sortname. The sortdir cookie is not rewritten in that last case.
        /// </summary>
        public override void SetSort(HttpResponse Response, string CollName)
        {
            CurrentSortColumnName = CollName;
            if (SortColumnName.ToLower() == CollName.ToLower())
            {
                if (IsAsc)
                {
                    WriteCookie(Response, "sortname", CollName);
                    WriteCookie(Response, "sortdir", false.ToString());
                }
                else
                {
                    CurrentSortColumnName = "";
                    WriteCookie(Response, "sortname", "");
                }

            }
            else
            {
                WriteCookie(Response, "sortname", CollName);
                WriteCookie(Response, "sortdir", true.ToString());
            }
        }

        /// <summary>
        /// Splits on commas and keeps only entries that int.TryParse accepts. Surrounding spaces
        /// are allowed and duplicates are kept, so "3, 5,x,,7,3" gives 3, 5, 7, 3.
        /// </summary>
        private List<int> Separate(string IDs)
        {
            var strArr = IDs.Split(',');
            var intList = new List<int>();
            foreach (var str in strArr)
            {
                if (int.TryParse(str, out var result))
                {
                    intList.Add(result);
                }
            }
            return intList;
        }
    }
}
