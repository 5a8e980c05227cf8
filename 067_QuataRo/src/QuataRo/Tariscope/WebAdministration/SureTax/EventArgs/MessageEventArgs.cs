/*
 * Event data that carries one text message, set when it is constructed.
 */
namespace QuataRo.Tariscope.WebAdministration.SureTax.EventArgs
{
    public class MessageEventArgs : System.EventArgs
    {
        /// <summary>
        /// The private setter keeps the message fixed for handlers.
        /// </summary>
        public string Message { get; private set; }

        public MessageEventArgs(string Message)
        {
            this.Message = Message;
        }
    }
}
