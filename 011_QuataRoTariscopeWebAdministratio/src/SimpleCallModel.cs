/*
 * Holds a short call record. The second constructor fills it from the current row of a
 * SqlDataReader, reading columns by name through the shared DataReader helpers and casting integer
 * columns to the record type, call type and direction enums.
 */
using Microsoft.Data.SqlClient;

using QuataRo.Shared.Components;
using QuataRo.Shared.Components.DAL;
using QuataRo.Tariscope.Common;

using System;
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class SimpleCallModel
    {
        public long ID { get; set; }
        public string NumberA { get; set; }
        public string FromAbonent { get; set; }
        public string ToAbonent { get; set; }
        public string ToTelephone { get; set; }
        public string CallingParty { get; set; }
        public string CalledParty { get; set; }
        public string NumberB { get; set; }
        public int CallSeconds { get; set; }
        public decimal Cost { get; set; }
        public DateTime CallDateTime { get; set; }
        public decimal Cost2 { get; set; }

        /// <summary>
        /// These three values are stored as integers and cast in the row constructor.
        /// </summary>
        public RecordTypeEnum RecType { get; set; }
        public EnumCallType CallType { get; set; }
        public CallDirection CallDirection { get; set; }

        public SimpleCallModel() { }

        /// <summary>
        /// The reader must already be positioned on a row. Unlike ObserverCallInfoModel,
        /// CallDateTime here is non-nullable and read with GetDate. The enum casts accept any
        /// integer, even one that has no named member.
        /// </summary>
        public SimpleCallModel(SqlDataReader rs)
        {
            ID = DataReader.GetInt64(rs, "ID");
            CallDateTime = DataReader.GetDate(rs, "CallDateTime");
            CallingParty = DataReader.GetString(rs, "CallingParty");
            CalledParty = DataReader.GetString(rs, "CalledParty");
            ToTelephone = DataReader.GetString(rs, "ToTelephone");
            FromAbonent = DataReader.GetString(rs, "FromAbonent");
            ToAbonent = DataReader.GetString(rs, "ToAbonent");
            NumberA = DataReader.GetString(rs, "NumberA");
            NumberB = DataReader.GetString(rs, "NumberB");
            CallSeconds = DataReader.GetInt32(rs, "CallSeconds");
            RecType = (RecordTypeEnum)DataReader.GetInt32(rs, "RecType");
            CallType = (EnumCallType)DataReader.GetInt32(rs, "CallType");
            CallDirection = (CallDirection)DataReader.GetInt32(rs, "CallDirection");
            Cost = DataReader.GetDecimal(rs, "Cost");
            Cost2 = DataReader.GetDecimal(rs, "Cost2");
        }
    }
}
