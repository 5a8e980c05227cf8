/*
 * Holds one call record. The second constructor fills it from the current row of a SqlDataReader,
 * reading each column by name through the shared DataReader helpers.
 */
using Microsoft.Data.SqlClient;

using QuataRo.Shared.Components;
using QuataRo.Shared.Components.DAL;

using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ObserverCallInfoModel
    {
        public long ID { get; set; }
        public DateTime? CallDateTime { get; set; }
        public string NumberA { get; set; }
        public string NumberB { get; set; }
        public int CallDuration { get; set; }
        public decimal Cost { get; set; }
        public string FromAbonent { get; set; }
        public string ToAbonent { get; set; }
        public string FromTelephone { get; set; }
        public string ToTelephone { get; set; }
        public string Originator { get; set; }
        public string Terminator { get; set; }
        public ObserverCallInfoModel() { }
        /// <summary>
        /// The reader must already be positioned on a row, so the caller calls Read first and then
        /// builds one model per row.
        /// </summary>
        public ObserverCallInfoModel(SqlDataReader rs)
        {
            ID = DataReader.GetInt64(rs, "ID");
            // The date is the only nullable value, so this model can carry a call with no date.
            CallDateTime = DataReader.GetNullableDate(rs, "CallDateTime");
            NumberA = DataReader.GetString(rs, "NumberA");
            NumberB = DataReader.GetString(rs, "NumberB");
            // The property and column names differ here: CallDuration is read from the CallSeconds
            // column.
            CallDuration = DataReader.GetInt32(rs, "CallSeconds");
            Cost = DataReader.GetDecimal(rs, "Cost");
            FromAbonent = DataReader.GetString(rs, "FromAbonent");
            ToAbonent = DataReader.GetString(rs, "ToAbonent");
            FromTelephone = DataReader.GetString(rs, "FromTelephone");
            ToTelephone = DataReader.GetString(rs, "ToTelephone");
            Originator = DataReader.GetString(rs, "Originator");
            Terminator = DataReader.GetString(rs, "Terminator");
        }
    }
}
