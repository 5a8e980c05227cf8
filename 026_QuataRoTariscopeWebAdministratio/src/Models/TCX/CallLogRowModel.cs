/*
 * One call log entry with its time, caller, destination, duration and answered flag. NumberA and
 * NumberB are not stored; they are read from CallerId and Destination each time.
 */
using System;
using System.Text.RegularExpressions;
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class CallLogRowModel
    {
        /// <summary>
        /// Lazily matches the first text in parentheses, so "Desk (101)" gives "101".
        /// </summary>
        static Regex regex = new Regex(@"\((.*?)\)");

        public string NumberA
        {
            get
            {
                var x = regex.Match(CallerId).Groups;

                // If there are no parentheses, the result is an empty string. Reading this while
                // CallerId is null throws, because Regex.Match rejects null.
                return x.Count > 1 ? x[1].Value : "";
            }
        }

        public string NumberB
        {
            get
            {
                var x = regex.Match(Destination).Groups;

                return x.Count > 1 ? x[1].Value : "";
            }
        }

        /// <summary>
        /// Call date
        /// </summary>
        public DateTime CallTime { get; set; }

        /// <summary>
        /// The caller informs
        /// </summary>
        public string CallerId { get; set; }

        /// <summary>
        /// Called informs, destination of the call
        /// </summary>
        public string Destination { get; set; }

        /// <summary>
        /// Call duration
        /// </summary>
        public string Duration { get; set; }

        public bool Answered { get; set; }

    }
}
