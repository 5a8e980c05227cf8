/*
 * Event arguments for restore events. Each constructor stores a text, a number, a flag, or a flag
 * together with a text. Any value left unset is returned as null, 0 or false.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
	public class RestoreEventArg : EventArgs
	{
		readonly string StringInfo;
		readonly int IntInfo;
		readonly bool BooleanInfo;

		public RestoreEventArg(string Text) => StringInfo = Text;

		public RestoreEventArg(int Number) => IntInfo = Number;

		public RestoreEventArg(bool boolean) => BooleanInfo = boolean;

		public RestoreEventArg(bool boolean, string Text)
		{
			BooleanInfo = boolean;
			StringInfo = Text;
		}

		public string GetStringInfo() => StringInfo;

		public int GetIntInfo() => IntInfo;

		public bool GetBooleanInfo() => BooleanInfo;
	}

	public delegate void RestoreEventHandler(object sender, RestoreEventArg e);
}
