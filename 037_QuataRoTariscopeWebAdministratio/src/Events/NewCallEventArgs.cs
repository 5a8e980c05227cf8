/*
 * Event data carrying the 64-bit id that TCPServer reads from a connection.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Events
{
    class NewCallEventArgs : EventArgs
    {
        public long ID { get; }
        public NewCallEventArgs(long ID)
        {
            this.ID = ID;
        }
    }
}
