/*
 * Saves buffered flow records to MySQL by executing the command text once per record, with each
 * $code placeholder replaced by a SQL literal. Connect opens a long-lived connection, and its
 * state alone decides whether WriteBuffer runs. The statements themselves go through a fresh
 * connection opened for each batch. While that state is closed, records stay buffered instead of
 * being dropped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using MySql.Data.MySqlClient;
using QuataRo.Shared.Binary;
using QuataRo.FlowCollector.Storage; using QuataRo.FlowCollector.Protocols;   

public class MySqlStorage : StorageBase
{
	MySqlConnection cn;
	MySqlCommand cmd;

	public override ConnectionState State
	{
		get
		{
			if (cn == null)
				return ConnectionState.Closed;
			else
				return cn.State;
		}
	}

	public override void Connect()
	{
		InsertFields = StorageBase._fieldNames.Where(x => Configuration.Fields.Contains(x.Key)).ToDictionary(x => x.Key, x => x.Value);

		cn = new MySqlConnection(Configuration.ConnectionString);
		try
		{
			cn.Open();
		}
		catch (MySqlException ex)
		{
			// Error numbers 0 and 1045 are rethrown with a readable message; any other number
			// rethrows the original exception with its stack intact.
			switch (ex.Number)
			{
				case 0:
					throw new Exception("Cannot connect to server. Contact administrator");

				case 1045:
					throw new Exception("Invalid username/password, please try again");

				default:
					throw;
			}
		}

		cmd = new MySqlCommand(Configuration.CommandText, cn);
	}

	public override void Close()
	{
		if (cn != null && cn.State != ConnectionState.Closed)
			cn.Close();
	}

	readonly List<FlowRecord> _recordsBuffer = new List<FlowRecord>();

	public override void AppendRecords(IEnumerable<FlowRecord> Data)
	{
		lock (_recordsBuffer)
			_recordsBuffer.AddRange(Data);
	}

	public override void WriteBuffer()
	{
		if (_recordsBuffer.Count == 0)
			return;

		if (State == ConnectionState.Closed)
			return;

		// Copying under the lock and then clearing lets appends continue while this batch is
		// written.
		List<FlowRecord> fullset;
		lock (_recordsBuffer)
		{
			fullset = _recordsBuffer.ToList();
			_recordsBuffer.Clear();
		}

		try
		{
			using (var cn = new MySqlConnection(Configuration.ConnectionString))
			{
				using (var cmd = new MySqlCommand(Configuration.CommandText, cn))
				{
					if (Configuration.CommandText == "bulk")
						new MySqlBulkLoader(cn).TableName = Configuration.TargetTableName;
					else
					{
						cn.Open();

						// Statements run one at a time. An error ends the loop, and the rest of
						// this batch is logged, not written.
						foreach (var record in fullset)
						{
							var builder = new StringBuilder(Configuration.CommandText);

							foreach (var pair in InsertFields)
							{
								builder.Replace("$" + pair.Value.Code, this.GetCommandValue((TemplateType)pair.Value.FlowFieldType, record));
							}

							cmd.CommandText = builder.ToString();
							cmd.ExecuteNonQuery();
						}
					}
				}
			}
		}
		catch (Exception ex)
		{
			Logger.Error(string.Format("Error executing SQL Server command: {0}", ex.ToString()));
		}
	}

	public override void FlushBuffer()
	{
		lock (_recordsBuffer)
			_recordsBuffer.Clear();
	}

	/// <summary>
	/// Builds MySQL literals: numbers are bare and in the invariant culture, strings are quoted and
	/// escaped, binary values are written as X'...' hex, and times as quoted yyyy-MM-dd HH:mm:ss.
	/// </summary>
	protected override string GetCommandValue(TemplateType parameter, FlowRecord record)
	{
		switch (parameter)
		{
			case TemplateType.EXPORTER_IP_V4_ADDRESS:
				var addr = record.FlowExporter.Address.GetAddressBytes();
				// An exporter address that isn't four bytes long is written as four zero bytes.
				if (addr.Length == 4)
					return "X'" + NetworkConverter.GetHexString(addr) + "'";
				else
					return "X'" + NetworkConverter.GetHexString(new byte[4]) + "'";
			case TemplateType.EXPORTER_IP_V6_ADDRESS:
				var addr6 = record.FlowExporter.Address.GetAddressBytes();
				// An address of another length gets 12 zero bytes in front, so a 4-byte IPv4
				// address becomes a 16-byte value.
				if (addr6.Length == 16)
					return "X'" + NetworkConverter.GetHexString(addr6) + "'";
				else
					return "X'" + NetworkConverter.GetHexString(new byte[12]) + NetworkConverter.GetHexString(addr6) + "'";
		}

		if (parameter == TemplateType.RecordCollected)
		{
			var value = record.RecordDate;
			return "'" + value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'";
		}
		else
		{
			switch (InsertFields[(int)parameter].DataType)
			{
				case "byte":
					return record.GetFieldByte(parameter).ToString(CultureInfo.InvariantCulture);
				case "uint16":
					return record.GetFieldUInt16(parameter).ToString(CultureInfo.InvariantCulture);
				case "uint32":
					return record.GetFieldUInt32(parameter).ToString(CultureInfo.InvariantCulture);
				case "uint64":
					return record.GetFieldUInt64(parameter).ToString(CultureInfo.InvariantCulture);
				case "string":
					// A null string is written as an empty quoted string.
					return "'" + MySqlHelper.EscapeString(record.GetFieldString(parameter) ?? string.Empty) + "'";
				case "binary":
					return "X'" + record.GetFieldHexString(parameter) + "'";
				case "ipv6":
					return "X'" + record.GetFieldHexString(parameter) + "'";
				case "mac":
					// Unlike binary fields, mac hex text is stored as a quoted string.
					return "'" + record.GetFieldHexString(parameter) + "'";
				case "datetime":
				case "unixtime":
					var value = record.GetFieldUnixTime(parameter);
					return "'" + value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'";
				default:
					return string.Empty;
			}
		}
	}
}
