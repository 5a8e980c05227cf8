/*
 * Holds one answered TCX call leg read from the TCX_GET_CALLS columns in order. Ring time runs
 * from start to answer and talk time from answer to end.
 */
using Npgsql;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Extensions;
using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Models
{
    public class TCXResponse
    {
        public DateTime StartTime { get; set; }
        public DateTime AnswerTime { get; set; }
        public DateTime EndTime { get; set; }
        public string DN { get; set; }
        public TimeSpan RingDuration { get { return AnswerTime - StartTime; } }
        public TimeSpan CallDuration { get { return EndTime - AnswerTime; } }

        public TCXResponse()
        { 
        }

        public TCXResponse(NpgsqlDataReader rs)
        {
            StartTime = rs.GetCSharpDate(0);
            AnswerTime = rs.GetCSharpDate(1);
            EndTime = rs.GetCSharpDate(2);
            // The extension is kept with the "Ext." text removed, so it can equal a Tariscope
            // terminator.
            DN = rs.GetString(3).Replace("Ext.", "");
        }
    }
}
