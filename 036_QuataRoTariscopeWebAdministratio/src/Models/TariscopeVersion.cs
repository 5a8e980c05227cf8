/*
 * Describes a release by date, download link and dotted version string, with operators that order
 * two releases by newness.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System;

namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	public class TariscopeVersion 
	{
		public readonly DateTime ReleaseDate;
		public readonly string DownloadLink;
		public readonly string Version;
		public TariscopeVersion() : this(DateTime.MinValue, TariscopeSettings.Links.DefaultDownloadLink, "0.0.0") { }

		public TariscopeVersion(DateTime ReleaseDate,string DownloadLink, string Version)
		{
			this.ReleaseDate = ReleaseDate;
			this.DownloadLink = DownloadLink;
			this.Version = Version;
		}
		/// <summary>
		/// == and != look only at Version, while Equals also compares ReleaseDate and DownloadLink.
		/// Two objects with the same version but different dates are therefore == yet not Equals.
		/// </summary>
		public static bool operator !=(TariscopeVersion obj1, TariscopeVersion obj2) { return obj1.Version != obj2.Version; }
		public static bool operator ==(TariscopeVersion obj1, TariscopeVersion obj2) { return obj1.Version == obj2.Version; }
		/// <summary>
		/// Drops the dots and compares the digits as integers, so "2.1.0" (210) beats "2.0.5"
		/// (205). Equal numbers fall back to the later ReleaseDate, and an unparseable version
		/// counts as 0.
		/// </summary>
		public static bool operator >(TariscopeVersion obj1, TariscopeVersion obj2)
		{
			int.TryParse(obj1.Version.Replace(".", ""), out int obj1Value);
			int.TryParse(obj2.Version.Replace(".", ""), out int obj2Value);

			if (obj1Value > obj2Value)
				return true;
			if (obj1Value == obj2Value)
			{
				return obj1.ReleaseDate > obj2.ReleaseDate;
			}
			return false;
		}
		public static bool operator <(TariscopeVersion obj1, TariscopeVersion obj2) => obj2 > obj1;

		public override bool Equals(object obj)
		{
			return obj is TariscopeVersion version &&
				   ReleaseDate == version.ReleaseDate &&
				   DownloadLink == version.DownloadLink &&
				   Version == version.Version;
		}

		public override int GetHashCode()
		{
			return HashCode.Combine(ReleaseDate, DownloadLink, Version);
		}
	}
}
