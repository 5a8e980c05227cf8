/*
 * Builds grid view definitions for call records and account service history, and writes view text
 * to a file. CreateView picks a builder by view type, then applies the caller's constant filter
 * and any positive row limit. The two call builders share one field list from CallsCommon and
 * differ only in their source. One source is a plain name; the other is a function-call expression
 * with the user id embedded as an escaped string literal. Each field is built by a fluent chain
 * setting its display name from resources, SQL data type, content type, format and visibility
 * flags.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Data;
using QuataRo.Tariscope.DataViews.Resources;
using CallRecord = QuataRo.Tariscope.WebAdministration.Models.DataViewCallModel;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    /// <summary>
    /// A stateless factory whose members are all static; each build call returns a new
    /// FilterGridView.
    /// </summary>
    public class TariscopeViewCreator
    {
        /// <summary>
        /// Returns null for any type other than Calls, Services and CallsJoinPhoneBook, so callers
        /// must check the result. userId is used only by the phone-book variant, where null turns
        /// into NULL in the source expression.
        /// </summary>
        public static FilterGridView CreateView(ViewTypeModel type, string ConstantFilter, int RowLimit, string userId = null)
        {
            // This instance is replaced in every handled case and discarded on the default path.
            FilterGridView fgv = new FilterGridView();

            switch (type)
            {
                case ViewTypeModel.Calls:
                    fgv = Calls();
                    break;
                case ViewTypeModel.Services:
                    fgv = Services();
                    break;
                case ViewTypeModel.CallsJoinPhoneBook:
                    fgv = CallsJoinPhoneBook(userId);
                    break;
                default:
                    return null;
            }

            // Overwrites any ConstantFilter the builder set; the builders here set none.
            fgv.ConstantFilter = ConstantFilter;
            // Zero or a negative value keeps the FilterGridView's own RowLimit. Passing 0
            // therefore means no override, not zero rows.
            if (RowLimit > 0)
                fgv.RowLimit = RowLimit;

            return fgv;
        }

        /// <summary>
        /// Replaces any existing file at filePath, since append is false. It writes the text plus a
        /// line break, encoded as UTF-16 little-endian, which StreamWriter prefixes with a byte
        /// order mark.
        /// </summary>
        public static void SaveView(string owner, string name, string text, string filePath)
        {
            // The using block disposes the writer, which flushes the text and closes the file even
            // if WriteLine throws.
            using (StreamWriter outputFile = new StreamWriter(filePath, false, Encoding.Unicode))
            {
                outputFile.WriteLine(text);
            }
        }

        /// <summary>
        /// The column set shared by both call views, named with nameof on the call record model. ID
        /// is the primary key, and ID, PBXID and ParentCallID are marked SetAlwaysInclude. 29 of
        /// the 42 columns are marked Hide. CategoryID and ReleaseCause set only a content type,
        /// with no data type.
        /// </summary>
        private static FilterGridView CallsCommon()
        {
            // The format templates are standard .NET format strings: "g" is short date with short
            // time, "d" is short date, "T" is long time, and "0.00" gives two decimal places.
            List<FilterViewField> fvfList = new List<FilterViewField>()
            {
                FilterViewField.Create(nameof(CallRecord.ID)).SetDisplayName(Resource.viCalls_ID).SetDataType(SqlDbType.Int).SetAlwaysInclude().SetPrimaryKey().Hide(),
                FilterViewField.Create(nameof(CallRecord.NodeId)).SetDisplayName(Resource.viCalls_Node).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.Node.ToString()).Hide(),
                FilterViewField.Create(nameof(CallRecord.PBXID)).SetDisplayName(Resource.viCalls_PBXID).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.Pbx.ToString()).SetAlwaysInclude(),
                FilterViewField.Create(nameof(CallRecord.CallDateTime)).SetDisplayName(Resource.viCalls_CallDateTime).SetDataType(SqlDbType.DateTime).SetFormatTemplate("g"),
                FilterViewField.Create(nameof(CallRecord.CallDate)).SetDisplayName(Resource.viCalls_CallDate).SetDataType(SqlDbType.Date).SetFormatTemplate("d").Hide(),
                FilterViewField.Create(nameof(CallRecord.CallTime)).SetDisplayName(Resource.viCalls_CallTime).SetDataType(SqlDbType.Time).SetFormatTemplate("T").Hide(),
                FilterViewField.Create(nameof(CallRecord.EndDateTime)).SetDisplayName(Resource.viCalls_EndDateTime).SetDataType(SqlDbType.DateTime).SetFormatTemplate("g").Hide(),
                FilterViewField.Create(nameof(CallRecord.RecType)).SetDisplayName(Resource.viCalls_RecType).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.RecType.ToString()),
                FilterViewField.Create(nameof(CallRecord.CallType)).SetDisplayName(Resource.viCalls_CallType).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.CallType.ToString()),
                FilterViewField.Create(nameof(CallRecord.CallDirection)).SetDisplayName(Resource.viCalls_Direction).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.Direction.ToString()),
                FilterViewField.Create(nameof(CallRecord.Originator)).SetDisplayName(Resource.viCalls_Originator).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.OriginatorAuxId)).SetDisplayName(Resource.viCalls_OriginatorAuxId).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.Terminator)).SetDisplayName(Resource.viCalls_Terminator).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.TerminatorAuxId)).SetDisplayName(Resource.viCalls_TerminatorAuxId).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.NumberA)).SetDisplayName(Resource.viCalls_NumberA).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(CallRecord.NumberB)).SetDisplayName(Resource.viCalls_NumberB).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(CallRecord.CallDuration)).SetDisplayName(Resource.viCalls_CallDuration).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.CallDurationDays)).SetDisplayName(Resource.viCalls_CallDurationDays).SetDataType(SqlDbType.Int).Hide(),
                FilterViewField.Create(nameof(CallRecord.CallSeconds)).SetDisplayName(Resource.viCalls_CallSeconds).SetDataType(SqlDbType.Int),
                FilterViewField.Create(nameof(CallRecord.Cost)).SetDisplayName(Resource.viCalls_Cost).SetDataType(SqlDbType.Float).SetFormatTemplate("0.00"),
                FilterViewField.Create(nameof(CallRecord.Cost2)).SetDisplayName(Resource.viCalls_Cost2).SetDataType(SqlDbType.Float).SetFormatTemplate("0.00").Hide(),
                FilterViewField.Create(nameof(CallRecord.ParentCallID)).SetDisplayName(Resource.viCalls_ParentCallID).SetDataType(SqlDbType.Int).SetAlwaysInclude().Hide(),
                FilterViewField.Create(nameof(CallRecord.AccessCode)).SetDisplayName(Resource.viCalls_AccessCode).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.Dialnumber)).SetDisplayName(Resource.viCalls_Dialnumber).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.OriginalDialnumber)).SetDisplayName(Resource.viCalls_OriginalDialnumber).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.CLID)).SetDisplayName(Resource.viCalls_CLID).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.OriginalClid)).SetDisplayName(Resource.viCalls_OriginalClid).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.DNIS)).SetDisplayName(Resource.viCalls_DNIS).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.FromAbonent)).SetDisplayName(Resource.viCalls_FromAbonent).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(CallRecord.FromDepartment)).SetDisplayName(Resource.viCalls_FromGroup).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(CallRecord.ToDepartment)).SetDisplayName(Resource.viCalls_ToGroup).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.FromTelephone)).SetDisplayName(Resource.viCalls_FromTelephone).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.ToTelephone)).SetDisplayName(Resource.viCalls_ToTelephone).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(CallRecord.CallingParty)).SetDisplayName(Resource.CallingParty).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.CalledParty)).SetDisplayName(Resource.CalledParty).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.CategoryID)).SetDisplayName(Resource.viCalls_CategoryID).SetContentType(ViewContentType.Category.ToString()).Hide(),
                FilterViewField.Create(nameof(CallRecord.Tarif)).SetDisplayName(Resource.viCalls_Tarif).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.RingTime)).SetDisplayName(Resource.viCalls_RingTime).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.HoldTime)).SetDisplayName(Resource.viCalls_HoldTime).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.ReleaseCause)).SetDisplayName(Resource.viCalls_ReleaseCause).SetContentType(ViewContentType.TerminateReason.ToString()),
                FilterViewField.Create(nameof(CallRecord.AuthCode)).SetDisplayName(Resource.viCalls_AuthCode).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(CallRecord.ProjectCode)).SetDisplayName(Resource.viCalls_ProjectCode).SetDataType(SqlDbType.Text).Hide()
            };
            // Source and ViewType are left unset here; Calls and CallsJoinPhoneBook fill them in.
            return new FilterGridView() { Fields = fvfList };
        }

        private static FilterGridView Calls() 
        {
            var fgv = CallsCommon();
            // Source is the plain name viCalls, with no argument.
            fgv.Source = "viCalls";
            fgv.ViewType = ViewTypeModel.Calls.ToString();
            return fgv;
        }

        /// <summary>
        /// Uses the same columns as Calls, but the source is a call to GetCallsJoinPhoneBook with
        /// the user id as its argument.
        /// </summary>
        private static FilterGridView CallsJoinPhoneBook(string userId)
        {
            var fgv = CallsCommon();
            // For userId ab'c the source becomes GetCallsJoinPhoneBook(N'ab''c'); for null it
            // becomes GetCallsJoinPhoneBook(NULL).
            fgv.Source = $"GetCallsJoinPhoneBook({ToSqlLiteral(userId)})";
            // ViewType is set to Calls rather than CallsJoinPhoneBook, so the result reports the
            // same type as the plain calls view.
            fgv.ViewType = ViewTypeModel.Calls.ToString();
            return fgv;
        }

        /// <summary>
        /// Renders a string as a T-SQL Unicode literal. The N prefix marks an nvarchar constant,
        /// and each single quote is doubled so it stays inside the literal.
        /// </summary>
        private static string ToSqlLiteral(string value)
        {
            // Null becomes the bare keyword NULL, not the quoted text N'NULL'.
            if (value == null)
                return "NULL";

            return "N'" + value.Replace("'", "''") + "'";
        }

        /// <summary>
        /// The column set for account service history, with source viAccountHistory and type
        /// Services. ID is the primary key and, unlike the call views, is not hidden. AbonentID
        /// gets SetVisible(false) and SetAlwaysInclude but no Hide, while AbonentServiceID and
        /// ServiceID get both SetVisible(false) and Hide.
        /// </summary>
        private static FilterGridView Services() 
        {
            // Payment and Charge are Float columns with no format template, unlike Cost in the
            // call views.
            List<FilterViewField> fvfList = new List<FilterViewField>()
            {
                FilterViewField.Create(nameof(AbonentServiceHistory.ID)).SetDisplayName(Resource.viAccountHistory_ID).SetDataType(SqlDbType.Int).SetAlwaysInclude().SetPrimaryKey(),
                FilterViewField.Create(nameof(AbonentServiceHistory.NodeId)).SetDisplayName(Resource.viCalls_Node).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.Node.ToString()).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.PbxId)).SetDisplayName(Resource.viCalls_PBXID).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.Pbx.ToString()).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.AbonentID)).SetDisplayName(Resource.viAccountHistory_AbonentID).SetVisible(false).SetDataType(SqlDbType.Int).SetAlwaysInclude(),
                FilterViewField.Create(nameof(AbonentServiceHistory.AbonentName)).SetDisplayName(Resource.viAccountHistory_AbonentName).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(AbonentServiceHistory.DN)).SetDisplayName(Resource.viAccountHistory_DN).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.AbonentServiceID)).SetDisplayName(Resource.viAccountHistory_AbonentServiceID).SetVisible(false).SetDataType(SqlDbType.Int).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.ServiceID)).SetDisplayName(Resource.viAccountHistory_ServiceID).SetVisible(false).SetDataType(SqlDbType.Int).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.ServiceName)).SetDisplayName(Resource.viAccountHistory_ServiceName).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(AbonentServiceHistory.ServiceCode)).SetDisplayName(Resource.viAccountHistory_ServiceCode).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(AbonentServiceHistory.ServicePeriod)).SetDisplayName(Resource.viAccountHistory_ServicePeriod).SetDataType(SqlDbType.Int).SetContentType(ViewContentType.ServicePeriod.ToString()),
                FilterViewField.Create(nameof(AbonentServiceHistory.RecDate)).SetDisplayName(Resource.viAccountHistory_RecDate).SetDataType(SqlDbType.DateTime).SetFormatTemplate("g"),
                FilterViewField.Create(nameof(AbonentServiceHistory.Description)).SetDisplayName(Resource.viAccountHistory_Description).SetDataType(SqlDbType.Text),
                FilterViewField.Create(nameof(AbonentServiceHistory.Payment)).SetDisplayName(Resource.viAccountHistory_Payment).SetDataType(SqlDbType.Float),
                FilterViewField.Create(nameof(AbonentServiceHistory.Charge)).SetDisplayName(Resource.viAccountHistory_Charge).SetDataType(SqlDbType.Float),
                FilterViewField.Create(nameof(AbonentServiceHistory.FromDate)).SetDisplayName(Resource.viAccountHistory_FromDate).SetDataType(SqlDbType.DateTime).SetFormatTemplate("g").Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.ToDate)).SetDisplayName(Resource.viAccountHistory_ToDate).SetDataType(SqlDbType.DateTime).SetFormatTemplate("g").Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.BankAuthority)).SetDisplayName(Resource.viAccountHistory_BankAuthority).SetDataType(SqlDbType.Text).Hide(),
                FilterViewField.Create(nameof(AbonentServiceHistory.ServiceUsedAmount)).SetDisplayName(Resource.viAccountHistory_ServiceUsedAmount).SetDataType(SqlDbType.Int).Hide(),
            };

            // Unlike the call builders, this one sets Source and ViewType directly when creating
            // the grid.
            return new FilterGridView() { Source = "viAccountHistory", Fields = fvfList, ViewType = ViewTypeModel.Services.ToString() };
        }
    }
}
