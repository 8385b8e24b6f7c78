// Part of the SQL Server stand-in: TDS packets and the tokens of SQL Server's responses
// (login acknowledgement, environment changes, column metadata, rows, errors, done).
using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>Builds one response message and sends it as TDS packets of type 4 (tabular result).</summary>
    sealed class TdsWriter
    {
        readonly Stream net;
        readonly MemoryStream buf = new MemoryStream();
        byte packetId;
        public int PacketSize = 4096;

        public TdsWriter(Stream net) { this.net = net; }

        public void Byte(int v) => buf.WriteByte((byte)v);
        public void UShort(int v) { Byte(v); Byte(v >> 8); }
        public void Int(int v) { UShort(v); UShort(v >> 16); }
        public void Long(long v) { Int((int)v); Int((int)(v >> 32)); }
        public void Bytes(byte[] b) => buf.Write(b, 0, b.Length);
        public void BVarChar(string s) { Byte(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        /// <summary>Starts a token whose USHORT length follows its type byte; End fills the length in.</summary>
        public long Begin(int token) { Byte(token); UShort(0); return buf.Position; }
        public void End(long start)
        {
            long end = buf.Position, len = end - start;
            buf.Position = start - 2; UShort((int)len); buf.Position = end;
        }

        public void EnvChange(int type, string newValue, string oldValue)
        {
            long s = Begin(0xE3); Byte(type); BVarChar(newValue); BVarChar(oldValue); End(s);
        }

        public void EnvChange(int type, byte[] newValue, byte[] oldValue)
        {
            long s = Begin(0xE3); Byte(type);
            Byte(newValue.Length); Bytes(newValue); Byte(oldValue.Length); Bytes(oldValue);
            End(s);
        }

        public void Done(int token, int status, int curCmd, long count)
        {
            Byte(token); UShort(status); UShort(curCmd); Long(count);
        }

        public void Error(int number, int cls, string message)
        {
            long s = Begin(0xAA);
            Int(number); Byte(1); Byte(cls); UsVarChar(message); BVarChar("SQLSTANDIN"); BVarChar(""); Int(1);
            End(s);
        }

        public void Send(byte type = 4)
        {
            byte[] data = buf.ToArray();
            buf.SetLength(0);
            int max = PacketSize - 8, pos = 0;
            do
            {
                int n = Math.Min(max, data.Length - pos);
                bool last = pos + n >= data.Length;
                int len = n + 8;
                net.Write(new byte[] { type, (byte)(last ? 1 : 0), (byte)(len >> 8), (byte)len, 0, 0, packetId++, 0 }, 0, 8);
                net.Write(data, pos, n);
                pos += n;
            } while (pos < data.Length);
            net.Flush();
        }
    }

    /// <summary>One column of a result set as SQL Server describes it, and its values in TDS form.</summary>
    sealed class TdsColumn
    {
        public string Name;
        public Type Type; // int, DateTime or string: the schema's int, datetime and nvarchar, and COUNT's int

        static readonly DateTime Base = new DateTime(1900, 1, 1);

        public static TdsColumn For(string name, Type type)
        {
            // PostgreSQL's COUNT is a 64-bit integer; SQL Server's is int.
            return new TdsColumn { Name = name, Type = type == typeof(long) ? typeof(int) : type == typeof(int) || type == typeof(DateTime) ? type : typeof(string) };
        }

        public void WriteMeta(TdsWriter w)
        {
            w.Int(0);          // user type
            w.UShort(0x0009);  // nullable, updateable unknown
            if (Type == typeof(string)) { w.Byte(0xE7); w.UShort(0xFFFF); w.Bytes(Collation); }
            else if (Type == typeof(DateTime)) { w.Byte(0x6F); w.Byte(8); }
            else { w.Byte(0x26); w.Byte(4); }
            w.BVarChar(Name);
        }

        public void WriteValue(TdsWriter w, object v)
        {
            bool isNull = v == null || v is DBNull;
            if (Type == typeof(string))
            {
                if (isNull) { w.Long(-1); return; }
                byte[] b = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                w.Long(b.Length);
                if (b.Length > 0) { w.Int(b.Length); w.Bytes(b); }
                w.Int(0);
                return;
            }
            if (isNull) { w.Byte(0); return; }
            if (Type == typeof(DateTime))
            {
                DateTime d = (DateTime)v;
                int days = (int)(d.Date - Base).TotalDays;
                long ticks = (long)Math.Round(d.TimeOfDay.Ticks / 100000.0 * 3);
                w.Byte(8); w.Int(days); w.Int((int)ticks);
            }
            else { w.Byte(4); w.Int(Convert.ToInt32(v)); }
        }

        /// <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    }
}
