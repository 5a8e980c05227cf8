/*
 * Event arguments for move events. A constructor sets a text, a number, a flag, or a flag with a
 * text. Values it does not set read back as null, 0 or false.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
	public class MoveEventArg : EventArgs
	{
		readonly string StringInfo;
		readonly int IntInfo;
		readonly bool BooleanInfo;

		public MoveEventArg(string Text) => StringInfo = Text;

		public MoveEventArg(int Number) => IntInfo = Number;

		public MoveEventArg(bool boolean) => BooleanInfo = boolean;

		public MoveEventArg(bool boolean, string Text)
		{
			BooleanInfo = boolean;
			StringInfo = Text;
		}

		public string GetStringInfo() => StringInfo;

		public int GetIntInfo() => IntInfo;

		public bool GetBooleanInfo() => BooleanInfo;
	}

	public delegate void MoveEventHandler(object sender, MoveEventArg e);
}
