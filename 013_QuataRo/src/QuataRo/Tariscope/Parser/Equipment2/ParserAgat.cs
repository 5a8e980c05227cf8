/*
 * Turns fixed-width Agat call log lines into call records. ParseRow first drops lines that fail
 * IsRowValid, then cuts the date, duration, channel fields and number area out of fixed character
 * offsets. The two numbers and the three-character direction code near the line end go to
 * GetCallDirection. Its result decides whether channels become trunk legs through GetLineNumber,
 * whether IP addresses become gateways, and which number is stored as CLID or dial number.
 * Conference and hold legs are found by comparing channel text with values read from
 * ParserAgatService attributes. A line that throws inside the try block is logged and not saved.
 */
using System;
using QuataRo.Shared.Components;
using QuataRo.Shared.Logger;
using QuataRo.Shared.Types;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Equipment2
{
	public class ParserAgat : ParserTextStream
	{
		public override string PBXName { get; } = "RusTex АГАТ UX";

		/// <summary>
		/// Channel text marking a conference leg. It is read once per parser instance from the CFR
		/// member's attribute and compared verbatim with both trimmed channel fields in ParseRow.
		/// </summary>
		private readonly string _conference = EnumAttribute.GetFieldValue(ParserAgatService.CFR);
		/// <summary>
		/// Channel text marking a held call, read the same way from the HOLD member and compared
		/// with both channel fields.
		/// </summary>
		private readonly string _hold = EnumAttribute.GetFieldValue(ParserAgatService.HOLD);

		public ParserAgat()
		{
		}

		public ParserAgat(string connectionString)
			: base(connectionString)
		{
		}

		public ParserAgat(string connectionString, CallsController databaseWriter)
			: base(connectionString, databaseWriter)
		{
		}
		/// <summary>
		/// EQUIPMENT and PREFERREDSOURCE are answered here; every other command goes to the base
		/// class unchanged.
		/// </summary>
		public override object CustomCommand(string[] parameters)
		{
			switch (parameters[0])
			{
				case "EQUIPMENT":
					return Properties.Resources.RusTexAgatDescription;
				case "PREFERREDSOURCE":
					return "File";
			}

			return base.CustomCommand(parameters);
		}

		/// <summary>
		/// Adds file input to what the base class supports; every other feature is decided by the
		/// base.
		/// </summary>
		public override bool IsSupported(PbxParserFeature featureType)
		{
			if (featureType == PbxParserFeature.FileSourceSupport)
			{
				return true;
			}
			
			return base.IsSupported(featureType);
		}


		// Sample Row:
		// "+ 67950667 2019-04-19 15:31:48 111 001.01 19.04.2019 17:31:42 00:00:01 0005 005 8-(000)-000-00-00[8-(00" 

		protected override void ParseRow(string row)
		{
			// The check runs before the try block, so lines it rejects are skipped without any log
			// entry.
			if (!IsRowValid(row))
			{
				return;
			}

			try
			{
				var call = this.DatabaseWriter.CreateCall();
				// Characters 21 to 39 hold the start as day.month.year and time. The eight
				// characters from 41 hold the duration in a form TimeSpan.Parse accepts, so
				// "00:01:05" gives 65 seconds.
				call.CallDateTime = DateTime.ParseExact(row.Substring(21, 19), "dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
				call.CallDurationSeconds = (int)TimeSpan.Parse(row.Substring(41, 8)).TotalSeconds;

				// The number area runs from column 50 up to the last ten characters, which hold
				// the direction code.
				var rest = row.Substring(50, row.Length - 60);

				var splitRow = rest.Split(new[] { " " }, StringSplitOptions.RemoveEmptyEntries);
				string terminator = string.Empty;
				string originator = string.Empty;

				// A leading space means the first number column is blank, so a single token is the
				// caller; without it, a single token is the called number. With two or more
				// tokens, the first is the called number and the second the caller.
				if (char.IsWhiteSpace(rest[0]) && splitRow.Length == 1)
				{
					originator = splitRow[0].SubstringUntil("[");
				}
				else if (!char.IsWhiteSpace(rest[0]) && splitRow.Length == 1)
				{
					terminator = splitRow[0].SubstringUntil("[");
				}
				else
				{
					originator = splitRow[1].SubstringUntil("[");
					terminator = splitRow[0].SubstringUntil("[");
				}

				// The direction code is the three characters starting four from the end, trimmed.
				// Both numbers are passed along so LAN and WAN codes can be resolved by number
				// length.
				call.CallDirection = GetCallDirection(row.Substring(row.Length - 4, 3).Trim(), terminator, originator);

				// The incoming channel is at characters 11 to 14 and the outgoing one at 15 to 18.
				// Both are trimmed before use as trunk numbers or as conference and hold markers.
				var inChannel = row.Substring(11, 4).Trim();
				var outChannel = row.Substring(15, 4).Trim();

				switch (call.CallDirection)
				{
					case CallDirection.Incoming:
						// The external side is stored as a trunk leg built from the channel, while
						// the external number itself goes to CLID or Dialnumber.
						call.Originator = ParserCommon.FormatTrunkLeg(int.Parse(GetLineNumber(inChannel)));
						call.Terminator = terminator;
						call.CLID = originator;
						break;
					case CallDirection.Outgoing:
						call.Dialnumber = terminator;
						call.Originator = originator;
						call.Terminator = ParserCommon.FormatTrunkLeg(int.Parse(GetLineNumber(outChannel)));
						break;
					case CallDirection.Transit:
						// On transit calls, an IP address in place of a number stands for a
						// gateway. It replaces the trunk leg, and no dial number or CLID is kept
						// for that side.
						if (Validators.IsIP(terminator))
						{
							call.Terminator = ParserCommon.FormatGateway(terminator);
						}
						else
						{
							call.Terminator = ParserCommon.FormatTrunkLeg(int.Parse(GetLineNumber(outChannel)));
							call.Dialnumber = terminator;
						}

						if (Validators.IsIP(originator))
						{
							call.Originator = ParserCommon.FormatGateway(originator);
						}
						else
						{
							call.Originator = ParserCommon.FormatTrunkLeg(int.Parse(GetLineNumber(inChannel)));
							call.CLID = originator;
						}

						break;
					case CallDirection.Internal:
						call.Originator = originator;
						call.Terminator = terminator;
						break;
				}

				if (inChannel == _conference || outChannel == _conference)
				{
					call.RecordType = RecordTypeEnum.Conference;
				}

				// Hold time is set to 1 to mark that a hold channel took part; it is not a
				// measured time.
				if (inChannel == _hold || outChannel == _hold)
				{
					call.HoldTimeSeconds = 1;
				}

				DatabaseWriter.Save(call);
			}
			catch (Exception e)
			{
				Logger.Exception(e);
			}
		}

		/// <summary>
		/// Accepts only lines that start with "+ ", have an integer in the eight characters after
		/// that prefix, and have an integer in the first two characters of the direction code area.
		/// </summary>
		private static bool IsRowValid(string row)
		{
			if (!row.StartsWith("+ ", StringComparison.Ordinal))
			{
				return false;
			}

			// part when user scroll logs on printer
			if (!int.TryParse(row.Substring(2, 8), out var _))
			{
				return false;
			}

			if (!int.TryParse(row.Substring(row.Length - 4, 2), out var _))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Maps a channel field to a trunk number. Text containing NET gives 999000, DISA gives
		/// 777000, and any other non-integer gives 000000. An integer comes back without leading
		/// zeros, so "0005" becomes "5".
		/// </summary>
		private static string GetLineNumber(string row)
		{
			if (row.Contains("NET"))
			{
				return "999000";
			}

			if (row.Contains("DISA"))
			{
				return "777000";
			}

			var number = 0;
			if (!int.TryParse(row, out number))
			{
				return "000000";
			}

			return number.ToString();
		}

		/// <summary>
		/// A code that does not convert to an integer is logged and gives Unknown. Fixed codes map
		/// straight to a direction. LAN, WAN and the LAN-to-local passthrough code are decided by
		/// number length, where four characters or fewer count as an extension.
		/// </summary>
		private static CallDirection GetCallDirection(string direction, string calleeNumber, string callerNumber)
		{
			ParserAgatDirEx dir = ParserAgatDirEx.Undefined;
			try
			{
				dir = (ParserAgatDirEx)Convert.ToInt32(direction);
			}
			catch (Exception ex)
			{
				Logger.Error("Can not find direction from call log.");
				Logger.Exception(ex);
				return CallDirection.Unknown;
			}
			switch (dir)
			{
				case ParserAgatDirEx.IncomingLocal:
				case ParserAgatDirEx.IncomingIntercity:
				case ParserAgatDirEx.IncomingLocalService:
				case ParserAgatDirEx.IncomingIntercityService:
				case ParserAgatDirEx.IncomingWANService:
					return CallDirection.Incoming;
				case ParserAgatDirEx.IncomingInternal:
				case ParserAgatDirEx.OutgoingInternal:
				case ParserAgatDirEx.IncomingInternalService:
				case ParserAgatDirEx.OutgoingInternalService:
				case ParserAgatDirEx.IncomingLANService:
					return CallDirection.Internal;
				case ParserAgatDirEx.IncomingLAN:
				case ParserAgatDirEx.OutgoingLAN:
				case ParserAgatDirEx.PassthroughConnectionLANOutgoingLocal:
				case ParserAgatDirEx.IncomingWAN:
				case ParserAgatDirEx.OutgoingWAN:
					var callDirection = CallDirection.Unknown;
					// Example: callee "2105" and caller "12345678901" give Incoming. Both short,
					// or one short and the other an IP address, gives Internal. Both long gives
					// Unknown. An empty number has length 0 and counts as short.
					if (calleeNumber.Length <= 4 && callerNumber.Length <= 4
						|| calleeNumber.Length <= 4 && Validators.IsIP(callerNumber)
						|| callerNumber.Length <= 4 && Validators.IsIP(calleeNumber))
					{
						callDirection = CallDirection.Internal;
					}
					else if (calleeNumber.Length <= 4)
					{
						callDirection = CallDirection.Incoming;
					}
					else if (callerNumber.Length <= 4)
					{
						callDirection = CallDirection.Outgoing;
					}

					return callDirection;
				case ParserAgatDirEx.OutgoingLocal:
				case ParserAgatDirEx.OutgoingIntercity:
					return CallDirection.Outgoing;
				case ParserAgatDirEx.PassthroughConnectionBetweenTheChannels:
				case ParserAgatDirEx.PassthroughConnectionLANOutgoingIntercity:
				case ParserAgatDirEx.PassthroughConnectionWANOutgoingLocal:
				case ParserAgatDirEx.PassthroughConnectionWANOutgoingIntercity:
				case ParserAgatDirEx.PassthroughConnectionNET:
					return CallDirection.Transit;
				case ParserAgatDirEx.Undefined:
				case ParserAgatDirEx.ServiceService:
				default:
					return CallDirection.Unknown;
			}
		}
	}
}
