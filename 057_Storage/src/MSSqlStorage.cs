/*
 * Saves buffered flow records to SQL Server. It either runs one statement per record built from
 * the command text or, when the command text is exactly "bulk", does a single bulk copy into the
 * target table. Connect checks that the server can be reached and sets a flag that State, Close
 * and the per-record loop all read; no connection stays open between calls. WriteBuffer takes the
 * whole buffer by swapping in a new list, so records appended during a write go into the next
 * batch.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using QuataRo.Shared.Binary;
using QuataRo.FlowCollector.Storage; using QuataRo.FlowCollector.Protocols;

public class MsSqlStorage : StorageBase
{
	public override ConnectionState State
	{
		get
		{
			if (_isconnected)
				return ConnectionState.Open;
			else
				return ConnectionState.Closed;
		}
	}

	/// <summary>
	/// Set by a successful test connection in Connect and cleared by Close. WriteRecords checks it
	/// before each statement, so Close stops a batch partway through.
	/// </summary>
	bool _isconnected;

	public MsSqlStorage()
	{
		Logger.Info("MSSQL storage parser instance created");
	}

	public override void Connect()
	{
		InsertFields = StorageBase._fieldNames.Where(x => Configuration.Fields.Contains(x.Key)).ToDictionary(x => x.Key, x => x.Value);

		// This connection only proves the server can be reached and is disposed at once; each
		// writer opens its own.
		using (var cn = new SqlConnection(Configuration.ConnectionString))
		{
			try
			{
				cn.Open();
				_isconnected = true;
			}
			catch (SqlException ex)
			{
				_isconnected = false;
				throw new Exception("Error connecting SQL Server.", ex);
			}
		}
	}

	public override void Close()
	{
		// Only clears the flag, because no connection is held open.
		_isconnected = false;
	}

	List<FlowRecord> recordsBuffer = new List<FlowRecord>();
	readonly object recordsBufferLock = new object();
	public override void AppendRecords(IEnumerable<FlowRecord> Data)
	{
		lock (recordsBufferLock)
			recordsBuffer.AddRange(Data);
	}

	public override void WriteBuffer()
	{
		if (recordsBuffer.Count <= 0)
			return;

		List<FlowRecord> fullset;

		//Here, we replace the old variable with the thread's copy, and create a new version for the buffer.
		lock (recordsBufferLock)
		{
			fullset = recordsBuffer;
			recordsBuffer = new List<FlowRecord>();
		}

		// The batch has already been taken from the buffer, so while closed those records are
		// discarded.
		if (State == ConnectionState.Closed)
			return;

		using (var cn = new SqlConnection(Configuration.ConnectionString))
		{
			using (SqlCommand cmd = new SqlCommand(String.Empty, cn))
			{
				try
				{
					if (Configuration.CommandText == "bulk")
						WriteBulk(fullset);
					else
						WriteRecords(cn, fullset, cmd);
				}
				catch (Exception ex)
				{
					// Any failure logs the size of the whole batch as lost, even if some
					// statements had already run.
					Logger.Error(String.Format("Error executing SQL Server command while saving flows: {0}, {1} records lost.", ex, fullset.Count));
				}
			}
		}
	}

	/// <summary>
	/// Reuses one StringBuilder and one command, rebuilding the text from the template for each
	/// record. If the flag is cleared it returns early without an error.
	/// </summary>
	void WriteRecords(IDbConnection cn, IEnumerable<FlowRecord> RecordsToWrite, IDbCommand cmd)
	{
		cn.Open();
		StringBuilder strb = new StringBuilder();

		foreach (var record in RecordsToWrite)
		{
			strb.Length = 0;
			strb.Append(Configuration.CommandText);

			foreach (var pair in InsertFields)
			{
				strb.Replace("$" + pair.Value.Code, GetCommandValue((TemplateType)pair.Value.FlowFieldType, record));
			}

			cmd.CommandText = strb.ToString();

			if (!_isconnected)
			{
				Logger.Info("Flows save process interrupted because MSSQL connection closed.");
				return;
			}

			cmd.ExecuteNonQuery();
		}
	}

	void WriteBulk(IEnumerable<FlowRecord> RecordsToWrite)
	{
		// FireTriggers makes the server run insert triggers on the target table during the copy.
		SqlBulkCopy sbc = new SqlBulkCopy(Configuration.ConnectionString, SqlBulkCopyOptions.FireTriggers);
		var dt = new DataTable();

		sbc.DestinationTableName = Configuration.TargetTableName;
		InitFields(dt);

		foreach (var pair in InsertFields)
		{
			// Source and destination columns both take the field code as their name, so the target
			// table needs columns with those names.
			sbc.ColumnMappings.Add(pair.Value.Code, pair.Value.Code);
		}

		foreach (var record in RecordsToWrite)
		{
			var row = dt.NewRow();
			try
			{
				foreach (var pair in InsertFields)
				{
					row[pair.Value.Code] = GetBulkInsertValue((TemplateType)pair.Value.FlowFieldType, record);
				}
			}
			catch (Exception ex)
			{
				// A field that fails to convert is logged and the row is still added, with that
				// field and any later ones left unset.
				Logger.Exception(ex);
			}
			dt.Rows.Add(row);
		}

		sbc.WriteToServer(dt);
	}

	/// <summary>
	/// Column types follow each field's DataType and must accept what GetBulkInsertValue returns
	/// for it, such as Byte[] for binary and DateTime for unixtime. Unknown types become string
	/// columns.
	/// </summary>
	void InitFields(DataTable dt)
	{
		foreach (var pair in InsertFields)
		{
			switch (pair.Value.DataType)
			{
				case "byte":
					dt.Columns.Add(pair.Value.Code, typeof(Byte));
					break;
				case "uint16":
					dt.Columns.Add(pair.Value.Code, typeof(UInt16));
					break;
				case "uint32":
					dt.Columns.Add(pair.Value.Code, typeof(UInt32));
					break;
				case "uint64":
					dt.Columns.Add(pair.Value.Code, typeof(UInt64));
					break;
				case "string":
					dt.Columns.Add(pair.Value.Code, typeof(String));
					break;
				case "binary":
					dt.Columns.Add(pair.Value.Code, typeof(Byte[]));
					break;
				case "ipv6":
					dt.Columns.Add(pair.Value.Code, typeof(Byte[]));
					break;
				case "mac":
					dt.Columns.Add(pair.Value.Code, typeof(String));
					break;
				case "datetime":
					dt.Columns.Add(pair.Value.Code, typeof(DateTime));
					break;
				case "unixtime":
					dt.Columns.Add(pair.Value.Code, typeof(DateTime));
					break;
				default:
					dt.Columns.Add(pair.Value.Code, typeof(String));
					break;
			}
		}
	}

	/// <summary>
	/// Returns typed values for the DataTable instead of SQL text. The IPv4 exporter address
	/// becomes a UInt32 produced by EndianBitConverter.Big from the address bytes starting at
	/// offset 0.
	/// </summary>
	Object GetBulkInsertValue(TemplateType parameter, FlowRecord record)
	{
		switch (parameter)
		{
			case TemplateType.EXPORTER_IP_V4_ADDRESS:
				var addr = record.FlowExporter.Address.GetAddressBytes();
				return EndianBitConverter.Big.ToUInt32(addr, 0);
			case TemplateType.EXPORTER_IP_V6_ADDRESS:
				return record.FlowExporter.Address.GetAddressBytes();
		}

		if (parameter == TemplateType.RecordCollected)
		{
			return record.RecordDate;
		}
		else
		{
			switch (InsertFields[(int)parameter].DataType)
			{
				case "byte":
					return record.GetFieldByte(parameter);
				case "uint16":
					return record.GetFieldUInt16(parameter);
				case "uint32":
					return record.GetFieldUInt32(parameter);
				case "uint64":
					return record.GetFieldUInt64(parameter);
				case "string":
					return record.GetFieldString(parameter);
				case "binary":
					return record.GetFieldBytes(parameter);
				case "ipv6":
					return record.GetFieldBytes(parameter);
				case "mac":
					return record.GetFieldHexString(parameter);
				case "datetime":
				case "unixtime":
					return record.GetFieldUnixTime(parameter);
				default:
					return string.Empty;
			}
		}
	}

	public override void FlushBuffer()
	{
		// Drops pending records without writing them.
		lock (recordsBufferLock)
			recordsBuffer.Clear();

		Logger.Info("MSSQL Storage buffer dropped");
	}
}
