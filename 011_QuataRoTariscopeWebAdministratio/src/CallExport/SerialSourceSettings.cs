/*
 * Keeps serial-port source settings, defaulting to COM1 at 9600 baud, 8 data bits and one stop
 * bit; Get writes them as XML and Set returns what FromXml reads from Model.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class SerialSourceSettings : ISourceSettings
    {
        public string PortName { get; set; } = "COM1";
        public int BaudRate { get; set; } = 9600;
        public int DataBits { get; set; } = 8;
        public StopBitsEnum StopBits { get; set; } = StopBitsEnum.One;
        /// <summary>
        /// Parity and Handshaking start at their enum's zero value.
        /// </summary>
        public ParityEnum Parity { get; set; }
        public HandshakeEnum Handshaking { get; set; }
        public bool DiscardNull { get; set; }

        public string Get()
        {
            return this.ToXml();
        }

        public ISourceSettings Set(string Model)
        {
            return this.FromXml(Model);
        }
    }
}
