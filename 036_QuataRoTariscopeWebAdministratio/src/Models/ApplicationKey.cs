/*
 * Models a license key as string fields plus a free-form attribute map, and converts it to and
 * from XML with a License root. ToXML writes each field as a child element and the map under
 * Attributes. FromXML reads the same names back, so the two lists must stay in step. Reading is
 * forgiving: a missing element leaves that field at its default.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	internal class ApplicationKey
	{
        public string Version = "2.0";
        public string ApplicationName = "";
        public string ApplicationVersion = "";
        public string IssuedDate = "";
        public string PublisherName = "";
        public string KeyDescription = "";
        internal string ValidFrom = "";
        internal string ValidTo = "";
        public string SubscriptionTo = "";
        internal string TrialPeriod = "";
        internal string ComputerID = "";
        /// <summary>
        /// Extra key values such as edition or serial. ToXML uses each key as an element name, so
        /// keys must be valid XML names or CreateElement throws.
        /// </summary>
        public Dictionary<string, string> Attributes = new Dictionary<string, string>();
        public DateTime? GetValidFrom()
		{
			if (string.IsNullOrEmpty(ValidFrom)) return null;
			return UnPrepareDate(ValidFrom);
		}
		public DateTime? GetValidTo()
		{
			if (string.IsNullOrEmpty(ValidTo)) return null;
			return UnPrepareDate(ValidTo);
		}
        /// <summary>
        /// Falls back in stages, so the result is never null. A blank SubscriptionTo uses ValidTo.
        /// A blank or unparseable ValidTo, or an unparseable SubscriptionTo, gives
        /// DateTime.MaxValue.
        /// </summary>
        public DateTime GetSubscriptionTo()
        {
            if (string.IsNullOrWhiteSpace(SubscriptionTo))
                return GetValidTo() ?? DateTime.MaxValue;
            return UnPrepareDate(SubscriptionTo) ?? DateTime.MaxValue;
        }
        internal UInt16 GetTrialPeriod()
		{
			return Convert.ToUInt16(string.IsNullOrWhiteSpace(TrialPeriod) ? -1 : Convert.ToInt32(TrialPeriod));
		}

		public string GetComputerID()
		{
			return ComputerID;
		}
		public string GetAttribute(string name, string defaultvalue = "")
		{
			string ret = defaultvalue;
			// TryGetValue sets ret to null on a miss, so the default is assigned again.
			if (!Attributes.TryGetValue(name, out ret))
				ret = defaultvalue;
			return ret;
		}

		public XmlDocument ToXML()
		{
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<License></License>");
			xmlDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
			
			AddElement("Version", Version ,xmlDoc);
			AddElement("ApplicationName",  ApplicationName, xmlDoc);
			AddElement("ApplicationVersion",  ApplicationVersion, xmlDoc);
			AddElement("IssuedDate",  IssuedDate, xmlDoc);
			AddElement("ValidFrom",  ValidFrom, xmlDoc);
			AddElement("ValidTo",  ValidTo, xmlDoc);
			AddElement("TrialPeriod",  TrialPeriod, xmlDoc);
			AddElement("SubscriptionTo",  SubscriptionTo, xmlDoc);
			AddElement("KeyDescription", KeyDescription, xmlDoc);
			AddElement("PublisherName", PublisherName, xmlDoc);
			AddElement(WellKnownAttributes.ComputerID, ComputerID, xmlDoc);

            XmlNode att = AddElement("Attributes", "", xmlDoc);
			foreach (KeyValuePair<string, string> pair in Attributes)
			{
				AddElement(pair.Key, pair.Value, xmlDoc, att);
			}
			
			return xmlDoc;
		}
		public static ApplicationKey FromXML(XmlDocument xmlDoc)
		{
			ApplicationKey result = new ApplicationKey();
			
			TryReadElement(xmlDoc, "Version", ref result.Version);
			TryReadElement(xmlDoc, "ApplicationName",ref result.ApplicationName);
			TryReadElement(xmlDoc, "ApplicationVersion",ref result.ApplicationVersion);
			TryReadElement(xmlDoc, "IssuedDate",ref result.IssuedDate);
			TryReadElement(xmlDoc, "ValidFrom",ref result.ValidFrom);
			TryReadElement(xmlDoc, "ValidTo",ref result.ValidTo);
			TryReadElement(xmlDoc, "SubscriptionTo",ref result.SubscriptionTo);
			TryReadElement(xmlDoc, "TrialPeriod",ref result.TrialPeriod);
			TryReadElement(xmlDoc, "KeyDescription", ref result.KeyDescription);
			TryReadElement(xmlDoc, "PublisherName", ref result.PublisherName);
			TryReadElement(xmlDoc, WellKnownAttributes.ComputerID, ref result.ComputerID);

            // Add throws on a repeated child name, and the catch then keeps only the entries read
            // before it; a missing Attributes element leaves the map empty.
            result.Attributes.Clear();
			try
			{
				foreach (XmlNode n in xmlDoc.DocumentElement.SelectSingleNode("Attributes").ChildNodes)
				{
					result.Attributes.Add(n.Name, n.InnerText);
				}
			}
			catch { }
			return result;
		}

		public static string PrepareDate(DateTime dt)
		{
			return dt.ToString("yyyyMMdd HH:mm:ss");
		}

		/// <summary>
		/// Expects an eight-digit date, a space and a 24-hour time with seconds, the pattern
		/// PrepareDate writes. Surrounding spaces are trimmed and any other shape gives null; a
		/// null argument throws in Trim.
		/// </summary>
		public static DateTime? UnPrepareDate(string dt)
		{
			if (DateTime.TryParseExact(dt.Trim(), "yyyyMMdd HH:mm:ss", null, System.Globalization.DateTimeStyles.None, out DateTime value))
			{
				return value;
			}
			else
			{
				return null;
			}
		}


		/// <summary>
		/// Appends a text element under RootNode, or under the License root when none is given, and
		/// returns it so callers can nest children.
		/// </summary>
		private XmlNode AddElement(string Name, string Value, XmlDocument xmldoc, XmlNode RootNode = null)
		{
			if (RootNode == null)
			{
				RootNode = xmldoc.DocumentElement;
			}
			XmlElement element = xmldoc.CreateElement(Name);
			element.InnerText = Value;
			RootNode.AppendChild(element);
			return element;
		}

		/// <summary>
		/// Overwrites dest only when the path matches. A missing node makes SelectSingleNode return
		/// null, and the swallowed exception leaves dest unchanged.
		/// </summary>
		private static void TryReadElement(XmlDocument xmlDoc, string XPath, ref string dest)
		{
			try
			{
				dest = xmlDoc.DocumentElement.SelectSingleNode(XPath).InnerText;
			}
			catch { }
		}
	}
}
