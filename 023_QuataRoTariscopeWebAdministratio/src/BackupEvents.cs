/*
 * Event arguments for backup events. Each constructor fills one or two of the three values, and
 * the getters return the others at their defaults: null, 0 or false.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
	public class BackupEventArg : EventArgs
	{
		readonly string StringInfo;
		readonly int IntInfo;
		readonly bool BooleanInfo;

		public BackupEventArg(string Text) => StringInfo = Text;

		public BackupEventArg(int Number) => IntInfo = Number;

		public BackupEventArg(bool boolean) => BooleanInfo = boolean;

		public BackupEventArg(bool boolean, string Text)
		{
			BooleanInfo = boolean;
			StringInfo = Text;
		}

		public string GetStringInfo() => StringInfo;

		public int GetIntInfo() => IntInfo;

		public bool GetBooleanInfo() => BooleanInfo;
	}

	public delegate void BackupEventHandler(object sender, BackupEventArg e);
}
