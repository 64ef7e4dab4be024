// Stand-in for DotNetDBF (the dBASE III table reader and writer that the compatibility
// part uses for the older version's DBF files): DBFReader, DBFWriter, DBFField,
// NativeDbType and DBFException, handed on to the DBF classes of
// NetTopologySuite.IO.Esri.Shapefile. Numbers are read and written with '.' as the decimal
// separator whatever the culture. DBFWriter on an existing file appends to it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using NetTopologySuite.IO.Esri.Dbf;
using NetTopologySuite.IO.Esri.Dbf.Fields;

namespace DotNetDBF
{
    /// <summary>dBASE field types, by their type letter.</summary>
    public enum NativeDbType : byte
    {
        Char = (byte)'C',
        Numeric = (byte)'N',
        Float = (byte)'F',
        Date = (byte)'D',
        Logical = (byte)'L'
    }

    /// <summary>A DBF file that cannot be read or written as asked.</summary>
    public class DBFException : IOException
    {
        public DBFException(string message) : base(message)
        {
        }

        public DBFException(string message, Exception inner) : base(message, inner)
        {
        }
    }

    /// <summary>A column of a DBF table.</summary>
    public class DBFField
    {
        public DBFField(string name, NativeDbType type, int fieldLength, int decimalCount)
        {
            Name = name;
            DataType = type;
            FieldLength = fieldLength;
            DecimalCount = decimalCount;
        }

        public DBFField(string name, NativeDbType type, int fieldLength)
            : this(name, type, fieldLength, 0)
        {
        }

        public string Name { get; private set; }

        internal NativeDbType DataType { get; private set; }
        internal int FieldLength { get; private set; }
        internal int DecimalCount { get; private set; }

        internal static DBFField From(DbfField f)
        {
            return new DBFField(f.Name, (NativeDbType)(byte)f.FieldType, f.Length, f.NumericScale);
        }

        /// <summary>The column as NetTopologySuite writes it.</summary>
        internal DbfField ToDbfField()
        {
            switch (DataType)
            {
                case NativeDbType.Char:
                    return new DbfCharacterField(Name, FieldLength);
                case NativeDbType.Numeric:
                    if (DecimalCount > 0) return new DbfNumericDoubleField(Name, FieldLength, DecimalCount);
                    if (FieldLength < 10) return new DbfNumericInt32Field(Name, FieldLength);
                    return new DbfNumericInt64Field(Name, FieldLength);
                case NativeDbType.Float:
                    return new DbfFloatField(Name, FieldLength, DecimalCount);
                default:
                    throw new DBFException("Unsupported field type for writing: " + DataType + " (" + Name + ")");
            }
        }
    }

    /// <summary>Reads the records of a DBF table one after another; deleted records are skipped.</summary>
    public class DBFReader : IDisposable
    {
        private readonly DbfReader _reader;

        public DBFReader(Stream stream)
        {
            try
            {
                _reader = new DbfReader(stream, null);
            }
            catch (Exception ex)
            {
                throw new DBFException("Unable to read DBF header", ex);
            }
            var fields = new DBFField[_reader.Fields.Count];
            for (int i = 0; i < fields.Length; i++) fields[i] = DBFField.From(_reader.Fields[i]);
            Fields = fields;
        }

        public DBFField[] Fields { get; private set; }

        /// <summary>
        /// The next record as an object[] (text as a trimmed string, numbers as numbers, blank
        /// values as null), or null after the last record.
        /// </summary>
        public object[] NextRecord()
        {
            try
            {
                bool deleted;
                while (_reader.Read(out deleted))
                {
                    if (deleted) continue;
                    var values = _reader.Fields.GetValues();
                    for (int i = 0; i < values.Length; i++)
                    {
                        // a blank text value is a missing one
                        if (values[i] is string && ((string)values[i]).Trim().Length == 0) values[i] = null;
                    }
                    return values;
                }
                return null;
            }
            catch (Exception ex) when (!(ex is DBFException))
            {
                throw new DBFException("Unable to read DBF record: " + ex.Message, ex);
            }
        }

        public void Dispose()
        {
            _reader.Dispose();
        }
    }

    /// <summary>
    /// Writes records to a DBF table. A new file takes its columns from Fields and is written as
    /// records come. An existing file keeps its columns and records; the new records are added
    /// after them when the writer is disposed, so the file stays whole until then.
    /// </summary>
    public class DBFWriter : IDisposable
    {
        private readonly string _path;
        private List<DbfField> _fields;
        private Encoding _encoding;
        private List<object[]> _appendedRecords;
        private int _existingCount;
        private DbfWriter _writer;
        private Stream _stream;

        public DBFWriter(string path)
        {
            _path = path;
            if (File.Exists(path)) ReadExisting();
        }

        /// <summary>The columns of a new file; set once, before the first record.</summary>
        public DBFField[] Fields
        {
            set
            {
                if (_fields != null) throw new DBFException("Fields have already been set");
                if (value == null || value.Length == 0) throw new DBFException("A DBF table needs at least one field");
                try
                {
                    _fields = value.Select(f => f.ToDbfField()).ToList();
                    _encoding = Encoding.GetEncoding(1252); // Windows ANSI (language driver 0x57), as dBASE tools expect
                    Create();
                }
                catch (Exception ex) when (!(ex is DBFException))
                {
                    throw new DBFException("Unable to create DBF file " + _path, ex);
                }
            }
        }

        /// <summary>One record, its values in the order of the fields.</summary>
        public void WriteRecord(params object[] values)
        {
            if (_fields == null) throw new DBFException("Fields must be set before records are written");
            if (values == null || values.Length != _fields.Count)
                throw new DBFException(string.Format("Record has {0} values for {1} fields", values == null ? 0 : values.Length, _fields.Count));
            try
            {
                var converted = new object[values.Length];
                for (int i = 0; i < values.Length; i++) converted[i] = ToFieldValue(_fields[i], values[i]);
                if (_appendedRecords != null)
                {
                    _appendedRecords.Add(converted);
                }
                else
                {
                    _writer.Fields.SetValues(converted);
                    _writer.Write();
                }
            }
            catch (Exception ex) when (!(ex is DBFException))
            {
                throw new DBFException(string.Format("Unable to write record to {0}: {1}", _path, ex.Message), ex);
            }
        }

        public void Dispose()
        {
            try
            {
                if (_appendedRecords != null && _appendedRecords.Count > _existingCount)
                {
                    Create();
                    foreach (var rec in _appendedRecords)
                    {
                        _writer.Fields.SetValues(rec);
                        _writer.Write();
                    }
                }
            }
            finally
            {
                _appendedRecords = null;
                if (_writer != null) _writer.Dispose();
                if (_stream != null) _stream.Dispose();
                _writer = null;
                _stream = null;
            }
        }

        /// <summary>Starts the file at exactly the given path (whatever the case of its extension).</summary>
        private void Create()
        {
            _stream = new FileStream(_path, FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
            _writer = new DbfWriter(_stream, _fields, _encoding);
        }

        /// <summary>Takes the columns and records of an existing file, for new records to follow.</summary>
        private void ReadExisting()
        {
            _appendedRecords = new List<object[]>();
            try
            {
                using (var stream = File.Open(_path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                using (var reader = new DbfReader(stream, null))
                {
                    _fields = Enumerable.Range(0, reader.Fields.Count).Select(i => reader.Fields[i]).ToList();
                    _encoding = reader.Encoding;
                    bool deleted;
                    while (reader.Read(out deleted))
                    {
                        if (!deleted) _appendedRecords.Add(reader.Fields.GetValues());
                    }
                }
                _existingCount = _appendedRecords.Count;
            }
            catch (Exception ex)
            {
                throw new DBFException("Unable to open DBF file for appending: " + _path, ex);
            }
        }

        private static object ToFieldValue(DbfField field, object value)
        {
            if (value == null || value is DBNull) return null;
            var inv = CultureInfo.InvariantCulture;
            if (field is DbfCharacterField) return Convert.ToString(value, inv);
            if (field is DbfNumericInt32Field) return Convert.ToInt32(value, inv);
            if (field is DbfNumericInt64Field) return Convert.ToInt64(value, inv);
            if (field is DbfNumericDecimalField) return Convert.ToDecimal(value, inv);
            if (field is DbfNumericDoubleField || field is DbfFloatField) return Convert.ToDouble(value, inv);
            if (field is DbfDateField) return Convert.ToDateTime(value, inv);
            if (field is DbfLogicalField) return Convert.ToBoolean(value, inv);
            return value;
        }
    }
}
