/*
 * Turns comma-separated Avaya IP Office call detail rows into call records and links the rows that
 * belong to one call. ParseRow validates the split row, then uses RecordsCache, keyed by the call
 * id column, to set ParentCallID from the last row that announced a continuation. Direction comes
 * from the internal flag and the I/O column, and it selects which columns become originator,
 * terminator, CLID and dial number; trunk columns pass through ConvertToTrunkFormat. When the two
 * called-number columns differ, the row is saved twice: first with zero duration, then as a child
 * of itself carrying the real duration.
 */
using System;
using System.Collections.Generic;

using System.Linq;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Equipment2
{
	public class ParserAvayaIpOffice : ParserTextStream
	{
		/// <summary>
		/// Zero-based positions in the split row. ParseRow also reads columns 3, 13 and 16 by
		/// number.
		/// </summary>
		private enum ColumnType
		{
			CallDateTime = 0,
			CallDuration = 1,
			RingTimeSeconds = 2,
			CallDirection = 4,
			CalledNumber = 5,
			CalledNumberTwo = 6,
			IsInternal = 8,
			CallId = 9,
			HasContinuation = 10,
			PartyOneDevice = 11,
			HoldTimeSeconds = 15,
			Whateever = 16
		}

		private const string PBX_NAME = "Avaya IP Office";

		/// <summary>
		/// Set for each row in ParseRow and read again after the first save, so it only has meaning
		/// within one ParseRow call.
		/// </summary>
		private bool isGroup;

		/// <summary>
		/// Holds rows whose continuation flag is 1, keyed by call id. Only the latest row per id is
		/// kept, and any row without the flag empties the whole cache.
		/// </summary>
		private readonly Dictionary<long, CallItem> RecordsCache = new Dictionary<long, CallItem>();

		public ParserAvayaIpOffice()
		{
		}

		public ParserAvayaIpOffice(string connectionString)
			: base(connectionString)
		{
		}

		public ParserAvayaIpOffice(string connectionString, CallsController databaseWriter)
			: base(connectionString, databaseWriter)
		{
		}

		public override object CustomCommand(string[] parameters)
		{
			switch (parameters[0])
			{
				case "EQUIPMENT":
					return PBX_NAME;
				// Only EQUIPMENT and PREFERREDSOURCE are answered here; every other command goes
				// to the base class.
				case "PREFERREDSOURCE":
					return "TCP";
			}

			return base.CustomCommand(parameters);
		}

		/// <summary>
		/// Adds file input and long file processing to what the base class supports.
		/// </summary>
		public override bool IsSupported(PbxParserFeature featureType)
		{
			switch (featureType)
			{
				case PbxParserFeature.FileSourceSupport:
				case PbxParserFeature.LongFileProcessingSupport:
					return true;
			}

			return base.IsSupported(featureType);
		}

		#region PBX API overrides

		public override string PBXName
		{
			get { return PBX_NAME; }
		}

		protected override void ParseRow(string row)
		{
			var arrayRow = row.CsvSplit(',');

			if (!this.ValidateRow(arrayRow))
			{
				Logger.Debug(string.Concat("Invalid string format: ", row));
				return;
			}

			// Rows whose two called-number columns differ are treated as group calls and saved
			// twice further down.
			this.isGroup = arrayRow[5] != arrayRow[6];
			var call = DatabaseWriter.CreateCall();

			var callId = int.Parse(arrayRow[(int)ColumnType.CallId]);
			var hasContinuation = int.Parse(arrayRow[(int)ColumnType.HasContinuation]) == 1;

			CallItem cachedCall;
			// The cached item is the instance saved while an earlier row was parsed, so its ID is
			// the one that save produced.
			if (RecordsCache.TryGetValue(callId, out cachedCall))
			{
				call.ParentCallID = cachedCall.ID;
			}

			// Storing this row replaces any earlier one under the same id, so the next
			// continuation links to this row rather than to the first in the chain.
			if (hasContinuation)
			{
				RecordsCache[callId] = call;
			}
			else
			{
				RecordsCache.Clear();
			}

			// CallDateTime = 0
			call.CallDateTime = DateTime.Parse(arrayRow[(int)ColumnType.CallDateTime]);

			// We need to save duration of the master call, not each transfer. For more details see Communication Manager TB#152
			if (this.isGroup)
			{
				call.CallDurationSeconds = 0;
			}
			else
			{
				// CallDuration = 1,
				var duration = TimeSpan.Parse(arrayRow[(int)ColumnType.CallDuration]);
				call.CallDurationSeconds = (int)duration.TotalSeconds;
			}

			// CallDirection = 4,
			var isInternal = arrayRow[(int)ColumnType.IsInternal] == "1";
			// The internal flag in column 8 overrides the direction letter in column 4.
			call.CallDirection = this.GetCallDirection(arrayRow[(int)ColumnType.CallDirection], isInternal);

			// RingTimeSeconds = 2,
			call.RingTimeSeconds = int.Parse(arrayRow[(int)ColumnType.RingTimeSeconds]);

			// HoldTimeSeconds = 15
			call.HoldTimeSeconds = int.Parse(arrayRow[(int)ColumnType.HoldTimeSeconds]);

			// An Unknown direction matches no case, so originator and terminator stay unset.
			switch (call.CallDirection)
			{
				case CallDirection.Incoming:
					call.Originator = this.ConvertToTrunkFormat(arrayRow[(int)ColumnType.PartyOneDevice]);
					call.OriginatorAux = arrayRow[(int)ColumnType.PartyOneDevice];
					call.Terminator = arrayRow[(int)ColumnType.CalledNumber]; // CalledNumber = 5,
					call.TerminatorAux = arrayRow[13];
					// The calling column may hold "number@host"; only the part before '@' is kept,
					// so "201@host" gives CLID "201".
					var arrayCalled = arrayRow[3].Split('@');
					call.CLID = arrayCalled[0];
					break;
				case CallDirection.Outgoing:
					call.Originator = arrayRow[3];
					call.OriginatorAux = arrayRow[(int)ColumnType.PartyOneDevice];
					call.Terminator = this.ConvertToTrunkFormat(arrayRow[13]); 
					call.TerminatorAux = arrayRow[13];
					call.Dialnumber = arrayRow[(int)ColumnType.CalledNumber];
					break;
				case CallDirection.Internal:
					call.Originator = arrayRow[3];
					call.OriginatorAux = arrayRow[(int)ColumnType.PartyOneDevice];
					call.Terminator = arrayRow[(int)ColumnType.CalledNumber];
					call.TerminatorAux = arrayRow[13];
					break;
			}

			// Replaces the hold time read earlier with the sum of columns 15 and 16. That is why
			// ValidateRow checks both columns as integers.
			call.HoldTimeSeconds = int.Parse(arrayRow[15]) + int.Parse(arrayRow[16]);

			// Save parent record, compute it`s ID
			this.DatabaseWriter.Save(call);

			if (this.isGroup)
			{
				// Reuses the object that was just saved. It gets the real duration, the column 11
				// device without its first character as terminator, and its own ID as parent
				// before the second save.
				call.CallDurationSeconds = (int)TimeSpan.Parse(arrayRow[(int)ColumnType.CallDuration]).TotalSeconds;
				call.Terminator = arrayRow[(int)ColumnType.PartyOneDevice].Substring(1);
				call.ParentCallID = call.ID; // Save this record like child for parent record
				this.DatabaseWriter.SaveAsync(call);
			}
		}

		#endregion PBX API overrides

		#region Parse record

		/// <summary>
		/// The internal flag wins over the letter. "I" gives incoming, "O" gives outgoing, and
		/// anything else gives Unknown.
		/// </summary>
		private CallDirection GetCallDirection(string callDirection, bool isInternal)
		{
			if (isInternal)
			{
				return CallDirection.Internal;
			}

			if (callDirection == "I")
			{
				return CallDirection.Incoming;
			}

			return callDirection == "O" 
				? CallDirection.Outgoing 
				: CallDirection.Unknown;
		}

		/// <summary>
		/// Convert number in Avaya format to trunk and TrunkGroup
		/// </summary>
		/// <param name="rawTrunk">Example: S5;U</param>
		/// <returns></returns>
		private string ConvertToTrunkFormat(string rawTrunk)
		{
			var port = 0;
			// A plain number is used as the port directly. Otherwise the first character is
			// dropped and the rest is parsed, so "T9001" gives port 9001.
			if (!int.TryParse(rawTrunk, out port))
			{
				port = int.Parse(rawTrunk.Substring(1, rawTrunk.Length - 1));
			}

			return ParserCommon.FormatTrunkLeg(port);
		}

		private bool ValidateRow(string[] splitRow)
		{
			// Requires at least 17 columns so that index 16 exists. Only the fields that ParseRow
			// later parses as numbers, dates or time spans are checked.
			return splitRow.Length >= 17
				&& this.ValidateInt(splitRow, ColumnType.CallId)
				&& this.ValidateDateTime(splitRow, ColumnType.CallDateTime)
				&& this.ValidateTimeSpan(splitRow, ColumnType.CallDuration)
				&& this.ValidateInt(splitRow, ColumnType.RingTimeSeconds)
				&& this.ValidateInt(splitRow, ColumnType.HoldTimeSeconds)
				&& this.ValidateInt(splitRow, ColumnType.Whateever);
		}

		private bool ValidateInt(string[] row, ColumnType column)
		{
			var t = 0;
			return int.TryParse(row[(int)column], out t);
		}

		private bool ValidateDateTime(string[] row, ColumnType column)
		{
			var t = DateTime.MinValue;
			return DateTime.TryParse(row[(int)column], out t);
		}

		private bool ValidateTimeSpan(string[] row, ColumnType column)
		{
			var t = TimeSpan.MinValue;
			return TimeSpan.TryParse(row[(int)column], out t);
		}

		#endregion Parse record
	}
}
