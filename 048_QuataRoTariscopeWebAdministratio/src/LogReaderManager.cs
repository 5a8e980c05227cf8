/*
 * Reads a log file for display as HTML-safe lines: either the last part of the file or, in append
 * mode, only the bytes added since the previous read. It can also overwrite the file with a
 * cleared-log message. The read offset is the file length seen last time, kept in a field or in a
 * caller-owned variable depending on the overload.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class LogReaderManager
	{
		#region Constants

		private const long ShowMaxSize = 640000L;

		#endregion


		#region Properties

		public string ClearLogMsg {get; set;}

		public string LogFile {get; set;}

		#endregion


		#region Variables

		/// <summary>
		/// File length at the end of the last read by the field-based overload. After
		/// ResetLastLogSize, an append-only read seeks to 0 and takes the whole file, uncapped by
		/// ShowMaxSize.
		/// </summary>
		private long LastLogSize;

		#endregion


		#region Public Methods

		public List<string> ReadLogLines(bool AppendOnly = false)
		{
			List<string> Lines = new List<string>();
			if(!File.Exists(LogFile))
				return Lines;

			byte[] Buffer;

			using(FileStream LogStream = File.Open(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				if(AppendOnly)
				{
					// If the file has shrunk, as after ClearLogFile, the saved offset lies past
					// its end, so the read falls back to the last ShowMaxSize bytes.
					if(LogStream.Length >= LastLogSize)
						LogStream.Seek(LastLogSize, SeekOrigin.Begin);
					else
					{
						if(LogStream.Length > ShowMaxSize)
							LogStream.Seek(LogStream.Length - ShowMaxSize, SeekOrigin.Begin);

						AppendOnly = false;
					}
				}
				else if(LogStream.Length > ShowMaxSize)
					LogStream.Seek(LogStream.Length - ShowMaxSize, SeekOrigin.Begin);

				// The final byte of the file is left out of the buffer. When one byte or none
				// remains after the position, an empty list is returned and the saved length is
				// not updated.
				var Length = LogStream.Length - LogStream.Position - 1;

				if (Length < 1)
                    return Lines;

				Buffer = new byte[Length];

				LogStream.Read(Buffer, 0, Buffer.Length);

				LastLogSize = LogStream.Length;
			}

			// HTML encoding runs before spaces become &nbsp;, so the entities are not encoded
			// again. For example, "a<b c" yields "a&lt;b&nbsp;c".
			string[] tmp = System.Net.WebUtility.HtmlEncode(Encoding.UTF8.GetString(Buffer).Replace('\0',' ').Replace("\r\n", "\n")).Replace(" ", "&nbsp;").Split('\n');
			foreach(string ln in tmp)
				Lines.Add(ln);

			return Lines;
		}

		public List<string> ReadLogLines(ref long LastLogSize, bool AppendOnly = false)
		{
			List<string> Lines = new List<string>();
			if(!File.Exists(LogFile))
				return Lines;

			byte[] Buffer;

			using(FileStream LogStream = File.Open(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				if (AppendOnly)
				{
					if (LogStream.Length >= LastLogSize)
						LogStream.Seek(LastLogSize, SeekOrigin.Begin);
					else
					{
						if (LogStream.Length > ShowMaxSize)
							LogStream.Seek(LogStream.Length - ShowMaxSize, SeekOrigin.Begin);

						AppendOnly = false;
					}
				}
				else if (LogStream.Length > ShowMaxSize)
					LogStream.Seek(LogStream.Length - ShowMaxSize, SeekOrigin.Begin);

				var Length = LogStream.Length - LogStream.Position - 1;

				if (Length < 1)
                    return Lines;
                
				Buffer = new byte[Length];

				LogStream.Read(Buffer, 0, Buffer.Length);

				LastLogSize = LogStream.Length;
			}

            string[] tmp = System.Net.WebUtility.HtmlEncode(Encoding.UTF8.GetString(Buffer).Replace('\0', ' ').Replace("\r\n", "\n")).Replace(" ", "&nbsp;").Split('\n');

            foreach (string ln in tmp)
				Lines.Add(ln);

			return Lines;
		}

		public bool ClearLogFile()
		{
			if(!File.Exists(LogFile))
				return true;

			try
			{
				// ClearLogMsg is a format string whose {0} receives the current local time. Any
				// write failure returns false.
				File.WriteAllBytes(LogFile, Encoding.UTF8.GetBytes(string.Format(ClearLogMsg, System.DateTime.Now) + "\n"));
				return true;
			}
			catch { return false; }
		}

		public void ResetLastLogSize() { LastLogSize = 0; }

		#endregion
	}
}
