namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	/// <summary>
	/// Element names for request files and key XML. Case matters: "serial" and "Version" must match
	/// exactly what the key and parser use.
	/// </summary>
	internal static class WellKnownAttributes
	{
		public static string Owner = "owner";
		public static string Serial = "serial";
		public static string Version = "Version";
		public static string ApplicationName = "ApplicationName";
		public static string ApplicationVersion = "ApplicationVersion";
		public static string Contact = "Contact";
		public static string Address = "Address";
		public static string Email = "Email";
		public static string ComputerID = "ComputerID";
		public static string Comment = "Comment";
		public static string Edition = "edition";
        public static string UploadAddress = "http://activation.example/activation/tariscope.php";
        public static string DownloadAddress = "http://activation.example/activation/ars/{0}.key";
	}
}
