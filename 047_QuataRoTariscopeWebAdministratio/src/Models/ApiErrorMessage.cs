namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// The body of a refused REST API request: the reason, as "message".
    /// </summary>
    public class ApiErrorMessage<T>
    {
        public T message { get; set; }

        public ApiErrorMessage(T message)
        {
            this.message = message;
        }
    }
}
