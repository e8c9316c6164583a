// Stands in for the DotNetDBF library (DBFReader, DBFField, NativeDbType), reading dBase tables through the DBF core of stubs/CodeBase.
using System;
using System.Text;

namespace DotNetDBF
{
	/// <summary>dBase field types by their type letter; Character and Char are both 'C'.</summary>
	public enum NativeDbType : byte
	{
		Char = (byte)'C', Character = (byte)'C', Date = (byte)'D', Float = (byte)'F', Logical = (byte)'L',
		Memo = (byte)'M', Numeric = (byte)'N', Double = (byte)'O', Timestamp = (byte)'@'
	}

	public class DBFField
	{
		internal CodeBase.DbfField Field;
		public string Name => Field.Name;
		public NativeDbType DataTyp => (NativeDbType)Field.Type;
		public int FieldLen => Field.Length;
		public int decimalCount => Field.Decimals;
		public int DecimalCounter => Field.Decimals;
	}

	/// <summary>Reads a table record by record from the first; records marked deleted are skipped.</summary>
	public class DBFReader : IDisposable
	{
		static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
		readonly CodeBase.DbfTable table;
		int next = 1;

		public DBFReader(string fileName)
		{
			table = CodeBase.DbfTable.Open(fileName, true);
			Fields = table.Fields.ConvertAll(f => new DBFField { Field = f }).ToArray();
		}

		/// <summary>Code page of the text in the file (C and M fields).</summary>
		public Encoding CharEncoding { get; set; } = Latin1;
		public DBFField[] Fields { get; }
		/// <summary>Records in the file, deleted ones included.</summary>
		public int RecordCount => table.RecordCount;

		/// <summary>The values of the next record, or null after the last: C and M string, N and F decimal
		/// (DBNull when blank), D DateTime (null when blank), L bool.</summary>
		public object[] NextRecord()
		{
			while (next <= table.RecordCount)
			{
				byte[] rec = table.ReadRecord(next++);
				if (rec[0] == '*') continue;
				var values = new object[Fields.Length];
				for (int i = 0; i < values.Length; i++)
				{
					var f = Fields[i].Field;
					object v = table.GetValue(rec, f);
					if ((f.Type == 'N' || f.Type == 'F') && table.GetString(rec, f).Trim() == "") v = DBNull.Value;
					else if (v is string s) v = CharEncoding.GetString(Latin1.GetBytes(s));
					values[i] = v;
				}
				return values;
			}
			return null;
		}

		public void Close() => table.Dispose();
		public void Dispose() => table.Dispose();
	}
}
