// Stand-in for the outside LumenWorks CsvReader (LumenWorks.Framework.IO.Csv, in the version with
// section markers that 011 uses): a small working replacement with only the members that 011
// calls. It reads delimited records line by line from a TextReader: comment lines (starting with
// the comment character) and empty lines are skipped, fields may be quoted (the escape character
// before a quote keeps it), and with section markers only the lines between a line whose first
// field is the begin marker and the next line whose first field is the end marker are records.
namespace LumenWorks.Framework.IO.Csv
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;

    /// <summary>Which field values have their surrounding blanks removed.</summary>
    [Flags]
    public enum ValueTrimmingOptions
    {
        None = 0,
        UnquotedOnly = 1,
        QuotedOnly = 2
    }

    public class CsvReader : IDisposable
    {
        private TextReader _reader;
        private readonly char _delimiter, _quote, _escape, _comment;
        private readonly ValueTrimmingOptions _trimming;
        private readonly string _beginSection, _endSection;
        private bool _initialized, _firstRecordCached, _inSection, _eof;
        private int _fieldCount;
        private string[] _headers = new string[0];
        private string[] _record;
        private long _recordIndex = -1;
        private int _lineNumber;

        public CsvReader(TextReader reader, bool hasHeaders, char delimiter, char quote, char escape, char comment, ValueTrimmingOptions trimmingOptions)
            : this(reader, hasHeaders, delimiter, quote, escape, comment, trimmingOptions, null, null) { }

        /// <summary>Reads only the records between the line starting with beginSection and the line starting with endSection.</summary>
        public CsvReader(TextReader reader, bool hasHeaders, char delimiter, char quote, char escape, char comment, ValueTrimmingOptions trimmingOptions, string beginSection, string endSection)
        {
            if (reader == null) throw new ArgumentNullException("reader");
            _reader = reader;
            HasHeaders = hasHeaders;
            _delimiter = delimiter; _quote = quote; _escape = escape; _comment = comment;
            _trimming = trimmingOptions;
            _beginSection = beginSection;
            _endSection = endSection;
            _inSection = string.IsNullOrEmpty(beginSection);
        }

        public bool HasHeaders { get; private set; }

        /// <summary>The least number of fields of a record; shorter records read empty fields up to it.</summary>
        public int MinFieldCount { get; set; }

        /// <summary>Number of fields of a record (taken from the first record or the headers).</summary>
        public int FieldCount { get { EnsureInitialized(); return Math.Max(_fieldCount, MinFieldCount); } }

        public string[] GetFieldHeaders() { EnsureInitialized(); return (string[])_headers.Clone(); }

        public bool ReadNextRecord()
        {
            EnsureInitialized();
            if (_firstRecordCached) { _firstRecordCached = false; _recordIndex++; return true; }
            string[] next = ReadFields();
            if (next == null) { _record = null; return false; }
            if (next.Length > FieldCount)
                throw new InvalidDataException(string.Format("Record at line {0} has {1} fields, more than {2}.", _lineNumber, next.Length, FieldCount));
            _record = next;
            _recordIndex++;
            return true;
        }

        /// <summary>A field of the current record.</summary>
        public string this[int field]
        {
            get
            {
                if (_record == null || _firstRecordCached) throw new InvalidOperationException("No current record: call ReadNextRecord first.");
                if (field < 0 || field >= FieldCount) throw new ArgumentOutOfRangeException("field");
                return field < _record.Length ? _record[field] : "";
            }
        }

        /// <summary>A field of the given record; the reader moves forward to it (it can't move back).</summary>
        public string this[int record, int field]
        {
            get
            {
                if (record < _recordIndex) throw new InvalidOperationException("Cannot move back to record " + record + ".");
                while (_recordIndex < record)
                    if (!ReadNextRecord()) throw new InvalidOperationException("There is no record " + record + ".");
                return this[field];
            }
        }

        public void Dispose()
        {
            if (_reader != null) { _reader.Dispose(); _reader = null; }
        }

        private void EnsureInitialized()
        {
            if (_initialized) return;
            _initialized = true;
            string[] first = ReadFields();
            if (first == null) return;
            _fieldCount = first.Length;
            if (HasHeaders) _headers = first;
            else { _record = first; _firstRecordCached = true; }
        }

        /// <summary>The fields of the next record line, or null at the end of the data (or section).</summary>
        private string[] ReadFields()
        {
            if (_reader == null) throw new ObjectDisposedException("CsvReader");
            while (!_eof)
            {
                string line = _reader.ReadLine();
                if (line == null) { _eof = true; break; }
                _lineNumber++;
                if (line.Trim().Length == 0 || line[0] == _comment) continue;
                string[] fields = Split(line);
                string marker = fields[0].Trim();
                if (!_inSection)
                {
                    if (marker == _beginSection) _inSection = true;
                    continue;
                }
                if (!string.IsNullOrEmpty(_endSection) && marker == _endSection) { _eof = true; break; }
                return fields;
            }
            return null;
        }

        private string[] Split(string line)
        {
            var fields = new List<string>();
            var sb = new StringBuilder();
            int i = 0;
            while (true)
            {
                sb.Clear();
                bool quoted = i < line.Length && line[i] == _quote;
                if (quoted)
                {
                    i++;
                    while (i < line.Length)
                    {
                        char c = line[i];
                        if (c == _escape && i + 1 < line.Length && line[i + 1] == _quote) { sb.Append(_quote); i += 2; continue; }
                        if (c == _quote) { i++; break; }
                        sb.Append(c); i++;
                    }
                    while (i < line.Length && line[i] != _delimiter) i++;
                }
                else
                {
                    while (i < line.Length && line[i] != _delimiter) sb.Append(line[i++]);
                }
                string value = sb.ToString();
                bool trim = quoted ? (_trimming & ValueTrimmingOptions.QuotedOnly) != 0 : (_trimming & ValueTrimmingOptions.UnquotedOnly) != 0;
                fields.Add(trim ? value.Trim() : value);
                if (i >= line.Length) break;
                i++; // the delimiter
            }
            return fields.ToArray();
        }
    }
}
