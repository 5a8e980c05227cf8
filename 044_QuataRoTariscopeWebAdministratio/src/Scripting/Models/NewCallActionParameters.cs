namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models
{
    /// <summary>
    /// Handed to the new-call script: the ID of the call that the parser has just saved.
    /// </summary>
    public class NewCallActionParameters
    {
        public NewCallActionParameters(long callId)
        {
            CallId = callId;
        }

        public long CallId { get; }
    }
}
