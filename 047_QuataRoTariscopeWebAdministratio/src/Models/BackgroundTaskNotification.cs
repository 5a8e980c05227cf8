namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// One entry of the background tasks list (report queue, recharge) shown to the user.
    /// </summary>
    public class BackgroundTaskNotification
    {
        public string Title { get; set; }
        public string Time { get; set; }
        public string Icon { get; set; }
        public string Color { get; set; }
        public string Link { get; set; }
        public bool Completed { get; set; }
        /// <summary>
        /// Whether the entry shows a cancel button, which posts to PostCancel.
        /// </summary>
        public bool IsCancelButton { get; set; }
        public string PostCancel { get; set; }
    }
}
