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
		/// <summary>The key element that holds the end of validity (ApplicationKey.ValidTo).</summary>
		public static string ValidTo = "ValidTo";
		/// <summary>Not a key element: the name under which the computed expiry date (trial end or ValidTo, whichever is earlier) is asked for.</summary>
		public static string ExpireDate = "ExpireDate";
        public static string UploadAddress = "http://activation.example/activation/tariscope.php";
        public static string DownloadAddress = "http://activation.example/activation/ars/{0}.key";
	}
}
