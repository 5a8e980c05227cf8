/*
 * Buffers flow records in memory and writes them as text lines to files whose path comes from the
 * connection string, with date, hour and device tokens filled in. Connect must run first. It
 * selects the output fields and sets the size limit. It also decides, from whether %dev% is
 * present, if WriteBuffer writes one shared file or one file per exporter. Each line is the
 * command text with every $code placeholder replaced by the record's formatted value. Both write
 * paths clear the buffer afterwards, whether or not writing succeeded.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using QuataRo.Shared.Binary;
using QuataRo.FlowCollector.Storage; using QuataRo.FlowCollector.Protocols;   

public class FileStorage : StorageBase 
{
	/// <summary>
	/// Files are opened on each write, so this storage always reports itself as open and Close has
	/// nothing to release.
	/// </summary>
	public override ConnectionState State =>  ConnectionState.Open;
	private readonly List<FlowRecord> _records = new List<FlowRecord>();
	/// <summary>
	/// Size limit in bytes past which GetStreamWriter overwrites the file instead of appending to
	/// it: 20 × 1024 × 1024 = 20,971,520.
	/// </summary>
	private long _maximumOctets = 20 * 1024 * 1024; // Default to 20Mb

	bool _separateExporters;
	public override void Connect()
	{
		// Keeps only the field definitions whose keys appear in the configured field list;
		// GetCommandValue and both writers read this map.
		InsertFields = StorageBase._fieldNames.Where(x => Configuration.Fields.Contains(x.Key)).ToDictionary(x => x.Key, x => x.Value);

		// Zero or a negative value keeps the default; a value of 50 gives 50 × 1024 × 1024 =
		// 52,428,800 bytes.
		if (Configuration.MaxStorageSize > 0)
			_maximumOctets = Configuration.MaxStorageSize * 1024 * 1024;

		_separateExporters = Configuration.ConnectionString.Contains("%dev%");
	}

	public override void Close()
	{

	}

	public override void AppendRecords(IEnumerable<FlowRecord> Data)
	{
		// The writers hold the same lock while they enumerate and clear the list, so appends wait
		// for a write in progress to finish.
		lock (_records)
			_records.AddRange(Data);
	}

	public override void WriteBuffer()
	{
		if (_separateExporters)
			WriteSeparateEquipments();
		else
			WriteSingleFile();
	}

	public override void FlushBuffer()
	{
		lock (_records)
			_records.Clear();
	}

	protected override string GetCommandValue(TemplateType fieldId, FlowRecord record)
	{
		switch (fieldId)
		{
			case TemplateType.EXPORTER_IP_V4_ADDRESS:
				var ipv4 = record.FlowExporter.Address.GetAddressBytes();
				if (ipv4.Length == 4)
					return NetworkConverter.GetHexString(ipv4);
				else
					return NetworkConverter.GetHexString(new byte[4]);
			case TemplateType.EXPORTER_IP_V6_ADDRESS:
				var ipv6 = record.FlowExporter.Address.GetAddressBytes();
				if (ipv6.Length == 16)
					return NetworkConverter.GetHexString(ipv6);
				else
					return NetworkConverter.GetHexString(new byte[16]);
		}

		if (fieldId == TemplateType.RecordCollected)
		{
			var value = record.RecordDate;
			return value.ToString("yyyyMMdd HH:mm:ss");
		}
		else
		{
			// The lookup uses the numeric field id, so a field missing from InsertFields throws;
			// an unknown data type gives an empty string.
			switch (InsertFields[(int)fieldId].DataType)
			{
				case "byte":
					return record.GetFieldByte(fieldId).ToString(CultureInfo.InvariantCulture);
				case "uint16":
					return record.GetFieldUInt16(fieldId).ToString(CultureInfo.InvariantCulture);
				case "uint32":
					return record.GetFieldUInt32(fieldId).ToString(CultureInfo.InvariantCulture);
				case "uint64":
					return record.GetFieldUInt64(fieldId).ToString(CultureInfo.InvariantCulture);
				case "string":
					return record.GetFieldString(fieldId);
				case "binary":
					return "0x" + record.GetFieldHexString(fieldId);
				case "ipv6":
					return "0x" + record.GetFieldHexString(fieldId);
				case "datetime":
				case "unixtime":
					var time = record.GetFieldUnixTime(fieldId);
					return time.ToString("yyyyMMdd HH:mm:ss");
				default:
					return string.Empty;
			}
		}
	}

	private void WriteSingleFile()
	{
		if (_records.Count <=0)
			return;

		string fileName = GetFileName("all");

		lock (_records)
		{
			try
			{
				using (var sw = GetStreamWriter(fileName))
				{
					foreach (var record in _records)
					{
						var builder = new StringBuilder(Configuration.CommandText);
						foreach (var pair in InsertFields)
						{
							builder.Replace("$" + pair.Value.Code, this.GetCommandValue((TemplateType)pair.Value.FlowFieldType, record));
						}

						sw.WriteLine(builder.ToString());
					}

					sw.Flush();
				}
			}
			catch (Exception ex)
			{
				Logger.Exception(ex);
			}

			// Clearing after the try means a batch that failed to write is logged and then
			// dropped, not retried.
			_records.Clear();
		}
	}

	private void WriteSeparateEquipments()
	{
		if (_records.Count <= 0)
			return;

		lock (_records)
		{
			try
			{
				var separatedRecords = new Dictionary<string, List<string>>();

				// Records are grouped by the exporter's formatted IPv4 value, which also fills
				// %dev% in the file name, so each exporter gets one file per write.
				foreach (var record in _records)
				{
					var exporterIp = GetCommandValue(TemplateType.EXPORTER_IP_V4_ADDRESS, record);
					if (!separatedRecords.ContainsKey(exporterIp))
						separatedRecords.Add(exporterIp, new List<String>());

					var builder = new StringBuilder(Configuration.CommandText);
					foreach (var pair in InsertFields)
					{
						builder.Replace("$" + pair.Value.Code, this.GetCommandValue((TemplateType)pair.Value.FlowFieldType, record));
					}

					separatedRecords[exporterIp].Add(builder.ToString());
				}

				foreach (var exporter in separatedRecords.Keys)
				{
					var fileName = GetFileName(exporter);
					var sw = GetStreamWriter(fileName);

					foreach (var recordLine in separatedRecords[exporter])
						sw.WriteLine(recordLine);

					sw.Close();
				}
			}
			catch (Exception ex)
			{
				Logger.Exception(ex);
			}
			finally
			{
				_records.Clear();
			}
		}
	}

	/// <summary>
	/// The size is checked only when a writer is opened, so a file can exceed the limit by up to
	/// one batch before a later write overwrites it.
	/// </summary>
	private bool IsMaxFileSize(string path)
	{
		return File.Exists(path) && ((new FileInfo(path)).Length > _maximumOctets);
	}

	/// <summary>
	/// Date tokens come from local time without zero padding, so %d% on day 5 gives 5. The
	/// directory of the resulting path is created if needed.
	/// </summary>
	private string GetFileName(string DeviceIP)
	{
		var path = Configuration.ConnectionString;
		var now = DateTime.Now;

		if (path.Contains("%n%"))
			path = path.Replace("%n%", now.Hour.ToString(CultureInfo.InvariantCulture));

		if (path.Contains("%h%"))
			path = path.Replace("%h%", now.Hour.ToString(CultureInfo.InvariantCulture));

		if (path.Contains("%d%"))
			path = path.Replace("%d%", now.Day.ToString(CultureInfo.InvariantCulture));

		if (path.Contains("%m%"))
			path = path.Replace("%m%", now.Month.ToString(CultureInfo.InvariantCulture));

		if (path.Contains("%y%"))
			path = path.Replace("%y%", now.Year.ToString(CultureInfo.InvariantCulture));

		if (path.Contains("%dev%"))
			path = path.Replace("%dev%", DeviceIP);

		PathHelpers.EnsurePathExists(Path.GetDirectoryName(path));

		return path;
	}

	/// <summary>
	/// A missing file is created, an existing file above the size limit is truncated and rewritten,
	/// and any other file is appended to.
	/// </summary>
	private StreamWriter GetStreamWriter(string fileName)
	{
		if (!File.Exists(fileName))
			return File.CreateText(fileName);
		else
		{
			if (IsMaxFileSize(fileName))    // If we reached maximun file size, we overwrite old content
				return new StreamWriter(fileName, false);
			else                            // Else we append new content to the end of the file
				return new StreamWriter(fileName, true);
		}
	}
}
