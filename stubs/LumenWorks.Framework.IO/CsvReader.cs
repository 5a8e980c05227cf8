// Stand-in for the LumenWorks CSV reader (LumenWorks.Framework.IO.Csv.CsvReader), which is not
// served: own code with only the members that 065's DataRestore calls. Comma-delimited, fields in
// double quotes may hold commas, quotes (doubled) and line breaks; unquoted fields are trimmed;
// empty lines are skipped.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace LumenWorks.Framework.IO.Csv
{
  public class CsvReader : IDisposable
  {
    private const char Delimiter = ',';
    private const char Quote = '"';

    private TextReader _reader;
    private readonly bool _hasHeaders;
    private string[] _headers;
    private string[] _fields;
    private bool _initialized;
    private int _fieldCount;

    public CsvReader(TextReader reader, bool hasHeaders)
    {
      _reader = reader ?? throw new ArgumentNullException(nameof(reader));
      _hasHeaders = hasHeaders;
      CurrentRecordIndex = -1;
    }

    /// <summary>Zero-based index of the current record; -1 before the first one.</summary>
    public long CurrentRecordIndex { get; private set; }

    /// <summary>Number of fields of each record (the header's or the first record's).</summary>
    public int FieldCount
    {
      get
      {
        EnsureInitialized();
        return _fieldCount;
      }
    }

    /// <summary>The header names, or an empty array when the reader has no headers.</summary>
    public string[] GetFieldHeaders()
    {
      EnsureInitialized();
      return _headers == null ? new string[0] : (string[])_headers.Clone();
    }

    public string this[int field]
    {
      get
      {
        if (_fields == null)
          throw new InvalidOperationException("No current record.");
        if (field < 0 || field >= _fields.Length)
          throw new ArgumentOutOfRangeException(nameof(field));
        return _fields[field];
      }
    }

    /// <summary>Moves to the next record; false at the end of the data.</summary>
    public bool ReadNextRecord()
    {
      EnsureInitialized();
      string[] record;
      if (_fields == null && _pending != null)
      {
        record = _pending;
        _pending = null;
      }
      else
      {
        record = ReadRecord();
      }
      if (record == null)
      {
        _fields = null;
        return false;
      }
      if (record.Length != _fieldCount)
        throw new InvalidDataException($"Record {CurrentRecordIndex + 1} has {record.Length} fields, {_fieldCount} expected.");
      _fields = record;
      CurrentRecordIndex++;
      return true;
    }

    // The first record, read ahead to learn the field count when there are no headers.
    private string[] _pending;

    private void EnsureInitialized()
    {
      if (_initialized)
        return;
      _initialized = true;
      string[] first = ReadRecord();
      if (_hasHeaders)
      {
        _headers = first ?? new string[0];
        _fieldCount = _headers.Length;
      }
      else
      {
        _pending = first;
        _fieldCount = first == null ? 0 : first.Length;
      }
    }

    private string[] ReadRecord()
    {
      if (_reader == null)
        throw new ObjectDisposedException(nameof(CsvReader));
      int c = _reader.Peek();
      // Empty lines are skipped.
      while (c == '\r' || c == '\n')
      {
        _reader.Read();
        c = _reader.Peek();
      }
      if (c < 0)
        return null;

      List<string> fields = new List<string>();
      StringBuilder field = new StringBuilder();
      bool quoted = false;
      bool wasQuoted = false;
      while (true)
      {
        c = _reader.Read();
        if (quoted)
        {
          if (c < 0)
            throw new InvalidDataException("Unterminated quoted field.");
          if (c == Quote)
          {
            if (_reader.Peek() == Quote)
            {
              _reader.Read();
              field.Append(Quote);
            }
            else
              quoted = false;
          }
          else
            field.Append((char)c);
          continue;
        }
        if (c < 0 || c == '\r' || c == '\n' || c == Delimiter)
        {
          fields.Add(wasQuoted ? field.ToString() : field.ToString().Trim());
          field.Clear();
          wasQuoted = false;
          if (c == Delimiter)
            continue;
          if (c == '\r' && _reader.Peek() == '\n')
            _reader.Read();
          return fields.ToArray();
        }
        if (c == Quote && field.ToString().Trim().Length == 0)
        {
          field.Clear();
          quoted = true;
          wasQuoted = true;
        }
        else
          field.Append((char)c);
      }
    }

    public void Dispose()
    {
      _reader?.Dispose();
      _reader = null;
    }
  }
}
