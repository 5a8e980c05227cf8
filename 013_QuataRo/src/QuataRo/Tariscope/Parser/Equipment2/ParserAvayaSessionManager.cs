/*
 * Reads Avaya Session Manager call records that arrive either as text lines or as XML blocks and
 * writes each one as a call. Text input needs a date line before its call lines: the date is kept
 * in _callDate and joined with each later call's time of day, and call lines seen before any date
 * are dropped. XML lines are collected between <call> and </call>, and each closed block sets
 * _callDate from its own call time before it is written. Both formats end in WriteCall, which maps
 * the condition code and direction onto the record and saves it asynchronously.
 */
using System;
using System.Text;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Equipment2
{
	public class ParserAvayaSessionManager : ParserTextStream
	{
		public override string PBXName { get; } = "Avaya Session Manager";

		/// <summary>
		/// Buffer for the XML block being read; it is emptied at each opening call tag.
		/// </summary>
		private StringBuilder _xmlCall = new StringBuilder();
		/// <summary>
		/// Shared by both formats, so an XML block also sets the date used by text call lines that
		/// follow it.
		/// </summary>
		private DateTime _callDate;
		/// <summary>
		/// Year set by the SETYEAR command; zero means none was set.
		/// </summary>
		private int _forceYear;
		/// <summary>
		/// True between an opening and a closing call tag. XML lines outside a block are dropped.
		/// </summary>
		private bool _isOpenCallTag;

		public ParserAvayaSessionManager()
		{
		}

		public ParserAvayaSessionManager(string connectionString)
			: base(connectionString)
		{
		}

		public ParserAvayaSessionManager(string connectionString, CallsController databaseWriter)
			: base(connectionString, databaseWriter)
		{
		}

		public override object CustomCommand(string[] parameters)
		{
			switch (parameters[0])
			{
				case "EQUIPMENT":
					return Properties.Resources.AvayaAuraDescription;
				case "PREFERREDSOURCE":
					return "SFTP Client";
				case "SETYEAR":
					// The year is stored, and the command still falls through to the base class.
					this._forceYear = int.Parse(parameters[1]);
					Logger.Debug("Force year:" + this._forceYear);
					break;
			}
			return base.CustomCommand(parameters);
		}

		public override bool IsSupported(PbxParserFeature featureType)
		{
			// Adds file input and time-zone handling of call times to what the base class
			// supports.
			if (featureType == PbxParserFeature.FileSourceSupport
				|| featureType == PbxParserFeature.CallsInTimeZone)
			{
				return true;
			}
			return base.IsSupported(featureType);
		}

		protected override void ParseRow(string row)
		{
			// Text rows carry no year, so the current year is used unless SETYEAR has set one. A date
			// still ahead in the current year belongs to the previous one.
			var Year = DateTime.Now.Year;

			if (this._forceYear > 0)
			{
				Year = this._forceYear;
			}

			// XML lines are checked first, so they never reach the text date and call checks
			// below.
			if (AvayaSessionManagerXmlCall.IsXmlRow(row))
			{
				this.ParseXmlRow(row);
				return;
			}

			DateTime callDate;
			if (AvayaSessionManagerTxtCall.IsValidCallDate(row, out callDate))
			{
				this._callDate = new DateTime(Year, callDate.Month, callDate.Day);
				if (this._forceYear <= 0 && this._callDate > DateTime.Today) this._callDate = this._callDate.AddYears(-1);
				return;
			}

			if (!AvayaSessionManagerTxtCall.IsValidCall(row))
			{
				return;
			}

			// Call lines before any date line have no usable date and are skipped.
			if (this._callDate == default(DateTime))
			{
				return;
			}

			this.WriteCall(new AvayaSessionManagerTxtCall(row));
		}

		private void WriteCall(IAvayaSessionManagerCall avaya)
		{
			try
			{
				var call = DatabaseWriter.CreateCall();
				// Only the time of day comes from the call, and the date always comes from
				// _callDate.
				call.CallDateTime = _callDate + avaya.CallTime.TimeOfDay;
				call.CallDirection = avaya.GetCallDirection();
				call.CallDurationSeconds = avaya.Duration;

				// Only condition codes I, G and 6 set a terminate reason; any other code leaves it
				// at its default.
				switch (avaya.ConditionCode)
				{
					case "I":
						call.TerminateReason = EnumTerminateReason.UserBusy;
						break;
					case "G":
						call.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted;
						break;
					case "6":
						call.TerminateReason = EnumTerminateReason.UnassignedNumber;
						break;
				}

				// SIP endpoints are stored as gateways on the external side. Transit calls have
				// gateways on both sides, with the numbers kept in CLID and Dialnumber.
				switch (call.CallDirection)
				{
					case CallDirection.Internal:
						call.Originator = avaya.CallingNumber;
						call.Terminator = avaya.DialNumber;
						break;
					case CallDirection.Incoming:
						call.Originator = ParserCommon.FormatGateway(avaya.OriginatingSIP);
						call.Terminator = avaya.DialNumber;
						call.CLID = avaya.CallingNumber;
						break;
					case CallDirection.Outgoing:
						call.Originator = avaya.CallingNumber;
						call.Terminator = ParserCommon.FormatGateway(avaya.TerminatingSIP);
						call.Dialnumber = avaya.DialNumber;
						break;
					case CallDirection.Transit:
						call.Terminator = ParserCommon.FormatGateway(avaya.TerminatingSIP);
						call.Originator = ParserCommon.FormatGateway(avaya.OriginatingSIP);
						call.CLID = avaya.CallingNumber;
						call.Dialnumber = avaya.DialNumber;
						break;
				}

				DatabaseWriter.SaveAsync(call);
			}
			catch (Exception e)
			{
				Logger.Exception(e);
			}
		}

		private void ParseXmlRow(string row)
		{
			if (string.IsNullOrEmpty(row))
			{
				return;
			}

			// Tags are compared after trimming, so indented tags still open and close a block.
			if (row.Trim() == "<call>")
			{
				this._xmlCall.Length = 0;
				this._xmlCall.Append(row);
				this._isOpenCallTag = true;
				return;
			}

			if (row.Trim() == "</call>")
			{
				this._xmlCall.Append(row);
				this._isOpenCallTag = false;

				var call = new AvayaSessionManagerXmlCall(this._xmlCall.ToString());
				this._callDate = call.CallTime.Date;
				this.WriteCall(call);
				return;
			}

			if (this._isOpenCallTag)
			{
				this._xmlCall.Append(row);
			}
		}
	}
}
