/*
 * Holds a call's parties by ID and text: originator, terminator, their auxiliary values, original
 * dialed number and caller ID.
 */
namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class DestinationsData
    {
        public long CallID;
        public int OriginatorID;
        public int TerminatorID;
        public int OriginalDialnumberID;
        public int OriginalCLIDID;
        public int OriginatorAuxID;
        public int TerminatorAuxID;

        public string OriginatorAux;
        public string TerminatorAux;
        public string Originator;
        public string Terminator;
        public string OriginalDialnumber;
        public string OriginalCLID;

        /// <summary>
        /// MemberwiseClone copies every field, ints and string references alike, so reassigning a
        /// field on the copy leaves this instance unchanged.
        /// </summary>
        public DestinationsData ShallowCopy()
        {
            return (DestinationsData)this.MemberwiseClone();
        }
    }   
}
