// Stands in for the SQL Server database server: a TDS TYPE_INFO, and the reading and writing of values of that type.
using System;
using System.IO;
using System.Text;

namespace SqlServer
{
    internal class TdsType
    {
        public byte Code;
        public int MaxLen;
        public byte Precision;
        public byte Scale;
        public byte[] Collation;

        // SQL_Latin1_General_CP1_CI_AS
        public static readonly byte[] DefaultCollation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        private static readonly DateTime Base1900 = new DateTime(1900, 1, 1);
        /// <summary>
        /// Char values are decoded and encoded as ISO-8859-1 (code page 28591) here whatever the
        /// collation; SQL Server uses the collation's code page, which for
        /// SQL_Latin1_General_CP1_CI_AS is 1252 and differs from ISO-8859-1 in bytes 0x80 to 0x9F.
        /// </summary>
        private static readonly Encoding Ansi = Encoding.GetEncoding(28591);

        public TdsType(byte code, int maxLen = 0, byte precision = 0, byte scale = 0)
        {
            Code = code; MaxLen = maxLen; Precision = precision; Scale = scale;
            if (IsChar) Collation = DefaultCollation;
        }

        private bool IsChar { get { return Code == 0xA7 || Code == 0xAF || Code == 0xE7 || Code == 0xEF || Code == 0x23 || Code == 0x63; } }
        private bool IsUnicode { get { return Code == 0xE7 || Code == 0xEF || Code == 0x63; } }
        private bool IsShortLen { get { return Code == 0xA5 || Code == 0xA7 || Code == 0xAD || Code == 0xAF || Code == 0xE7 || Code == 0xEF; } }
        private bool IsLongLen { get { return Code == 0x22 || Code == 0x23 || Code == 0x63 || Code == 0x62; } }
        private bool IsPlp { get { return (IsShortLen && MaxLen == 0xFFFF) || Code == 0xF1; } }

        private static int FixedSize(byte code)
        {
            switch (code)
            {
                case 0x1F: return 0;
                case 0x30: case 0x32: return 1;
                case 0x34: return 2;
                case 0x38: case 0x3A: case 0x3B: return 4;
                case 0x3D: case 0x3E: case 0x7F: return 8;
            }
            return -1;
        }

        // The type that a column or an output value of this CLR value goes out as.
        public static TdsType For(Type t, bool wide)
        {
            if (t == typeof(int)) return new TdsType(0x26, 4);
            if (t == typeof(long)) return new TdsType(0x26, 8);
            if (t == typeof(short)) return new TdsType(0x26, 2);
            if (t == typeof(byte)) return new TdsType(0x26, 1);
            if (t == typeof(bool)) return new TdsType(0x68, 1);
            if (t == typeof(double)) return new TdsType(0x6D, 8);
            if (t == typeof(float)) return new TdsType(0x6D, 4);
            // Every decimal is described as decimal(38,10) here, not by a declared precision and
            // scale as SQL Server describes a column or output parameter.
            if (t == typeof(decimal)) return new TdsType(0x6A, 17, 38, 10);
            if (t == typeof(DateTime)) return new TdsType(0x6F, 8);
            if (t == typeof(Guid)) return new TdsType(0x24, 16);
            if (t == typeof(byte[])) return new TdsType(0xA5, wide ? 0xFFFF : 8000);
            return new TdsType(0xE7, wide ? 0xFFFF : 8000);
        }

        public static TdsType Read(BinaryReader r)
        {
            byte code = r.ReadByte();
            var t = new TdsType(code);
            if (FixedSize(code) >= 0) { t.MaxLen = FixedSize(code); return t; }
            switch (code)
            {
                case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6F:
                    t.MaxLen = r.ReadByte(); break;
                case 0x37: case 0x3F: case 0x6A: case 0x6C:
                    t.MaxLen = r.ReadByte(); t.Precision = r.ReadByte(); t.Scale = r.ReadByte(); break;
                case 0xF1:
                    if (r.ReadByte() != 0) { ReadBVarChar(r); ReadBVarChar(r); r.ReadBytes(r.ReadUInt16() * 2); }
                    break;
                // Other types, among them date, time, datetime2 and datetimeoffset, are refused
                // with 8016 in this stub, though SQL Server accepts them.
                default:
                    if (t.IsShortLen) t.MaxLen = r.ReadUInt16();
                    else if (t.IsLongLen) t.MaxLen = r.ReadInt32();
                    else throw new SqlError(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x" + code.ToString("X2") + " is not supported.");
                    break;
            }
            if (t.IsChar) t.Collation = r.ReadBytes(5);
            return t;
        }

        private static string ReadBVarChar(BinaryReader r)
        {
            return Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
        }

        public object ReadValue(BinaryReader r)
        {
            int fixedSize = FixedSize(Code);
            byte[] data;
            if (fixedSize >= 0) data = r.ReadBytes(fixedSize);
            else if (IsPlp)
            {
                ulong total = r.ReadUInt64();
                if (total == ulong.MaxValue) return null;
                var ms = new MemoryStream();
                for (int len = r.ReadInt32(); len != 0; len = r.ReadInt32()) ms.Write(r.ReadBytes(len), 0, len);
                data = ms.ToArray();
            }
            else if (IsShortLen)
            {
                int len = r.ReadUInt16();
                if (len == 0xFFFF) return null;
                data = r.ReadBytes(len);
            }
            else if (IsLongLen)
            {
                int len = r.ReadInt32();
                if (len == -1) return null;
                data = r.ReadBytes(len);
                // A sql_variant value is read past and given as null in this stub, unlike SQL
                // Server, which keeps it.
                if (Code == 0x62) return null;
            }
            else
            {
                int len = r.ReadByte();
                if (len == 0) return null;
                data = r.ReadBytes(len);
            }
            return Decode(data);
        }

        private object Decode(byte[] d)
        {
            switch (Code)
            {
                case 0x30: return d[0];
                case 0x32: return d[0] != 0;
                case 0x34: return BitConverter.ToInt16(d, 0);
                case 0x38: return BitConverter.ToInt32(d, 0);
                case 0x7F: return BitConverter.ToInt64(d, 0);
                case 0x26:
                    switch (d.Length) { case 1: return d[0]; case 2: return BitConverter.ToInt16(d, 0); case 4: return BitConverter.ToInt32(d, 0); default: return BitConverter.ToInt64(d, 0); }
                case 0x68: return d[0] != 0;
                case 0x3B: return BitConverter.ToSingle(d, 0);
                case 0x3E: return BitConverter.ToDouble(d, 0);
                case 0x6D: return d.Length == 4 ? (object)BitConverter.ToSingle(d, 0) : BitConverter.ToDouble(d, 0);
                case 0x3A: case 0x3D: case 0x6F:
                    if (d.Length == 4) return Base1900.AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2));
                    return Base1900.AddDays(BitConverter.ToInt32(d, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(d, 4) * (TimeSpan.TicksPerSecond / 300.0)));
                case 0x37: case 0x3F: case 0x6A: case 0x6C:
                    {
                        var big = new System.Numerics.BigInteger(Pad(d, 1));
                        // This cast overflows above about 7.9e28, so a value with 30 to 38
                        // significant digits, which SQL Server holds, fails here.
                        decimal v = (decimal)big;
                        for (int i = 0; i < Scale; i++) v /= 10;
                        return d[0] == 1 ? v : -v;
                    }
                case 0x24: return new Guid(d);
                case 0xA5: case 0xAD: case 0x22: return d;
                case 0xE7: case 0xEF: case 0x63: case 0xF1: return Encoding.Unicode.GetString(d);
                case 0xA7: case 0xAF: case 0x23: return Ansi.GetString(d);
            }
            return null;
        }

        private static byte[] Pad(byte[] d, int from)
        {
            var b = new byte[d.Length - from + 1];
            Array.Copy(d, from, b, 0, d.Length - from);
            return b;
        }

        public void WriteInfo(BinaryWriter w)
        {
            // Long (text) types and fixed types go out as their variable-length forms.
            byte code = Code;
            int maxLen = MaxLen;
            // ntext, text, image and xml go out as nvarchar(max), varchar(max) or varbinary(max),
            // not under their own type codes as SQL Server sends them.
            switch (code)
            {
                case 0x22: code = 0xA5; maxLen = 0xFFFF; break;
                case 0x23: code = 0xA7; maxLen = 0xFFFF; break;
                case 0x63: code = 0xE7; maxLen = 0xFFFF; break;
                case 0xF1: code = 0xE7; maxLen = 0xFFFF; break;
                case 0x30: code = 0x26; maxLen = 1; break;
                case 0x34: code = 0x26; maxLen = 2; break;
                case 0x38: code = 0x26; maxLen = 4; break;
                case 0x7F: code = 0x26; maxLen = 8; break;
                case 0x32: code = 0x68; maxLen = 1; break;
                case 0x3B: code = 0x6D; maxLen = 4; break;
                case 0x3E: code = 0x6D; maxLen = 8; break;
                case 0x3A: code = 0x6F; maxLen = 4; break;
                case 0x3D: code = 0x6F; maxLen = 8; break;
                case 0x37: code = 0x6A; break;
                case 0x3F: code = 0x6C; break;
                case 0x1F: code = 0xE7; maxLen = 8000; break;
            }
            Code = code; MaxLen = maxLen;
            if (IsChar && Collation == null) Collation = DefaultCollation;
            w.Write(code);
            switch (code)
            {
                case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6F: w.Write((byte)maxLen); break;
                // The length is always 17 here, while SQL Server sends 5, 9, 13 or 17 according to
                // the precision.
                case 0x6A: case 0x6C: w.Write((byte)17); w.Write(Precision == 0 ? (byte)38 : Precision); w.Write(Scale); MaxLen = 17; break;
                default: w.Write((ushort)maxLen); break;
            }
            if (IsChar) w.Write(Collation, 0, 5);
        }

        // Writes a value of the type that WriteInfo wrote.
        public void WriteValue(BinaryWriter w, object v)
        {
            if (v is DBNull) v = null;
            if (IsPlp)
            {
                if (v == null) { w.Write(ulong.MaxValue); return; }
                byte[] b = Bytes(v);
                w.Write((ulong)b.Length);
                if (b.Length > 0) { w.Write(b.Length); w.Write(b); }
                w.Write(0);
                return;
            }
            if (IsShortLen)
            {
                if (v == null) { w.Write((ushort)0xFFFF); return; }
                byte[] b = Bytes(v);
                if (b.Length > MaxLen) Array.Resize(ref b, MaxLen);
                w.Write((ushort)b.Length); w.Write(b);
                return;
            }
            if (v == null) { w.Write((byte)0); return; }
            try
            {
                switch (Code)
                {
                    case 0x26:
                        w.Write((byte)MaxLen);
                        switch (MaxLen)
                        {
                            case 1: w.Write(Convert.ToByte(v)); break;
                            case 2: w.Write(Convert.ToInt16(v)); break;
                            case 4: w.Write(Convert.ToInt32(v)); break;
                            default: w.Write(Convert.ToInt64(v)); break;
                        }
                        return;
                    case 0x68: w.Write((byte)1); w.Write((byte)(ToBool(v) ? 1 : 0)); return;
                    case 0x6D:
                        w.Write((byte)MaxLen);
                        if (MaxLen == 4) w.Write(Convert.ToSingle(v)); else w.Write(Convert.ToDouble(v));
                        return;
                    case 0x6F:
                        {
                            DateTime d = ToDate(v);
                            w.Write((byte)MaxLen);
                            if (MaxLen == 4)
                            {
                                w.Write((ushort)(d - Base1900).Days);
                                // Seconds are cut off here, whereas SQL Server rounds a
                                // smalldatetime to the nearest minute.
                                w.Write((ushort)d.TimeOfDay.TotalMinutes);
                            }
                            else
                            {
                                w.Write((d.Date - Base1900).Days);
                                w.Write((uint)Math.Round(d.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                            }
                            return;
                        }
                    case 0x6A: case 0x6C:
                        {
                            decimal d = Convert.ToDecimal(v);
                            for (int i = 0; i < Scale; i++) d *= 10;
                            d = Math.Round(d);
                            var big = new System.Numerics.BigInteger(Math.Abs(d));
                            byte[] mag = big.ToByteArray();
                            var b = new byte[16];
                            Array.Copy(mag, b, Math.Min(mag.Length, 16));
                            w.Write((byte)17); w.Write((byte)(d < 0 ? 0 : 1)); w.Write(b);
                            return;
                        }
                    case 0x24:
                        {
                            Guid g = v is Guid ? (Guid)v : v is byte[] ? new Guid((byte[])v) : new Guid(v.ToString());
                            w.Write((byte)16); w.Write(g.ToByteArray());
                            return;
                        }
                }
            }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            {
                throw new SqlError(245, "Conversion failed when converting the value '" + v + "' to the type of its column or parameter.");
            }
            throw new SqlError(8016, "Type 0x" + Code.ToString("X2") + " can not be returned.");
        }

        private static bool ToBool(object v)
        {
            if (v is bool) return (bool)v;
            // Any other string, even '2', gives false here; SQL Server converts a numeric string
            // to 1 when it is not zero and raises a conversion error for other text.
            if (v is string) { string s = (string)v; return s == "1" || string.Equals(s, "true", StringComparison.OrdinalIgnoreCase); }
            return Convert.ToInt64(v) != 0;
        }

        private static DateTime ToDate(object v)
        {
            if (v is DateTime) return (DateTime)v;
            if (v is string) return DateTime.Parse((string)v, System.Globalization.CultureInfo.InvariantCulture);
            return Base1900.AddDays(Convert.ToDouble(v));
        }

        private byte[] Bytes(object v)
        {
            if (v is byte[]) return (byte[])v;
            if (v is Guid) return ((Guid)v).ToByteArray();
            string s;
            // A DateTime becomes ISO-style text here, whereas SQL Server's default conversion of
            // datetime to text looks like 'Jan  1 1900 12:00AM'.
            if (v is DateTime) s = ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff");
            else if (v is IFormattable) s = ((IFormattable)v).ToString(null, System.Globalization.CultureInfo.InvariantCulture);
            else s = v.ToString();
            if (v is bool) s = (bool)v ? "1" : "0";
            // Text going into a binary type is encoded as UTF-8 here, while SQL Server turns
            // nvarchar into its UTF-16 bytes.
            if (Code == 0xA5 || Code == 0xAD) return Encoding.UTF8.GetBytes(s);
            return IsUnicode ? Encoding.Unicode.GetBytes(s) : Ansi.GetBytes(s);
        }
    }
}
