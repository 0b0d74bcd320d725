// Part of the SQL Server stand-in (Program.cs): reading the TDS requests that SqlClient sends and
// writing the tokens of the replies.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>A result set read from MariaDB, buffered whole.</summary>
    internal sealed class ResultSet
    {
        public string[] Names;
        public Type[] Types;
        public readonly List<object[]> Rows = new List<object[]>();
    }

    internal static class Tds
    {
        private static int SkipAllHeaders(byte[] payload) => BitConverter.ToInt32(payload, 0);

        public static string ReadBatchText(byte[] payload)
        {
            var start = SkipAllHeaders(payload);
            return Encoding.Unicode.GetString(payload, start, payload.Length - start);
        }

        /// <summary>Reads an RPC request: the procedure (name or id) and its parameters in order.</summary>
        public static List<KeyValuePair<string, object>> ReadRpc(byte[] payload, out string procedure)
        {
            var r = new BinaryReader(new MemoryStream(payload), Encoding.Unicode);
            r.ReadBytes(SkipAllHeaders(payload));
            var nameLength = r.ReadUInt16();
            // Procedure ids other than 10 give the name "?" here, which Backend answers with an
            // error. SQL Server also runs the other system procedures that clients send by id.
            procedure = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : ReadChars(r, nameLength);
            r.ReadUInt16();
            var parameters = new List<KeyValuePair<string, object>>();
            while (r.BaseStream.Position < payload.Length && payload[r.BaseStream.Position] != 0xFF && payload[r.BaseStream.Position] != 0x80)
            {
                var name = ReadChars(r, r.ReadByte());
                // Each parameter's status byte, which marks output parameters, is dropped, so
                // output values are never sent back. SQL Server returns them in RETURNVALUE
                // tokens.
                r.ReadByte();
                parameters.Add(new KeyValuePair<string, object>(name, ReadValue(r)));
            }
            return parameters;
        }

        private static string ReadChars(BinaryReader r, int count) => Encoding.Unicode.GetString(r.ReadBytes(count * 2));

        /// <summary>Reads a parameter's TYPE_INFO and its value.</summary>
        private static object ReadValue(BinaryReader r)
        {
            var type = r.ReadByte();
            switch (type)
            {
                case 0x30: return r.ReadByte();
                case 0x32: return r.ReadByte() != 0;
                case 0x34: return r.ReadInt16();
                case 0x38: return r.ReadInt32();
                case 0x7F: return r.ReadInt64();
                case 0x3E: return r.ReadDouble();
                case 0x3D: return ReadDateTime(r, 8);
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                    {
                        r.ReadByte();
                        var length = r.ReadByte();
                        if (length == 0) return DBNull.Value;
                        switch (type)
                        {
                            case 0x26: return length == 1 ? r.ReadByte() : length == 2 ? r.ReadInt16() : length == 4 ? (object)r.ReadInt32() : r.ReadInt64();
                            case 0x68: return r.ReadByte() != 0;
                            case 0x6D: return length == 4 ? (double)r.ReadSingle() : r.ReadDouble();
                            case 0x6E: return length == 4 ? r.ReadInt32() / 10000m : (((long)r.ReadInt32() << 32) | r.ReadUInt32()) / 10000m;
                            case 0x6F: return ReadDateTime(r, length);
                            default: return new Guid(r.ReadBytes(16));
                        }
                    }
                case 0x6A: case 0x6C:
                    {
                        r.ReadBytes(3);
                        var length = r.ReadByte();
                        if (length == 0) return DBNull.Value;
                        return ReadDecimal(r, length, r.ReadByte());
                    }
                case 0x28:
                    return r.ReadByte() == 0 ? (object)DBNull.Value : new DateTime(ReadDays(r) * TimeSpan.TicksPerDay);
                case 0x29: case 0x2A: case 0x2B:
                    {
                        var scale = r.ReadByte();
                        var length = r.ReadByte();
                        if (length == 0) return DBNull.Value;
                        var timeLength = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                        var time = r.ReadBytes(timeLength).Select((b, i) => (long)b << (8 * i)).Sum();
                        var ticks = time * (long)Math.Pow(10, 7 - scale);
                        if (type == 0x29) return new TimeSpan(ticks);
                        var value = new DateTime(ReadDays(r) * TimeSpan.TicksPerDay + ticks);
                        if (type == 0x2B) value = value.AddMinutes(r.ReadInt16());
                        return value;
                    }
                case 0xE7: case 0xA7: case 0xEF: case 0xAF: case 0xA5: case 0xAD:
                    {
                        var maxLength = r.ReadUInt16();
                        var text = type != 0xA5 && type != 0xAD;
                        if (text) r.ReadBytes(5);
                        byte[] bytes;
                        if (maxLength == 0xFFFF) bytes = ReadPlp(r);
                        else
                        {
                            var length = r.ReadUInt16();
                            bytes = length == 0xFFFF ? null : r.ReadBytes(length);
                        }
                        if (bytes == null) return DBNull.Value;
                        if (!text) return bytes;
                        // VARCHAR and TEXT values are decoded with the process's default encoding,
                        // not with the collation sent in TYPE_INFO as SQL Server does.
                        return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(bytes) : Encoding.Default.GetString(bytes);
                    }
                case 0x63: case 0x23: case 0x22:
                    {
                        r.ReadInt32();
                        if (type != 0x22) r.ReadBytes(5);
                        var length = r.ReadInt32();
                        if (length == -1) return DBNull.Value;
                        var bytes = r.ReadBytes(length);
                        return type == 0x63 ? Encoding.Unicode.GetString(bytes) : type == 0x23 ? Encoding.Default.GetString(bytes) : (object)bytes;
                    }
                default:
                    // Types not listed, such as xml, sql_variant and table-valued parameters, are
                    // refused here, while SQL Server accepts them.
                    throw new NotSupportedException($"The stand-in does not read parameters of TDS type 0x{type:X2}.");
            }
        }

        private static long ReadDays(BinaryReader r) => r.ReadByte() | (r.ReadByte() << 8) | (r.ReadByte() << 16);

        private static object ReadDateTime(BinaryReader r, int length)
        {
            var baseDate = new DateTime(1900, 1, 1);
            if (length == 4) return baseDate.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16());
            return baseDate.AddDays(r.ReadInt32()).AddTicks((long)Math.Round(r.ReadUInt32() * TimeSpan.TicksPerSecond / 300.0));
        }

        private static decimal ReadDecimal(BinaryReader r, int length, byte sign)
        {
            var parts = new int[4];
            for (var i = 0; i < (length - 1) / 4; i++) parts[i] = r.ReadInt32();
            return new decimal(parts[0], parts[1], parts[2], sign == 0, 0);
        }

        private static byte[] ReadPlp(BinaryReader r)
        {
            if (r.ReadUInt64() == ulong.MaxValue) return null;
            var data = new MemoryStream();
            for (var chunk = r.ReadInt32(); chunk > 0; chunk = r.ReadInt32()) data.Write(r.ReadBytes(chunk), 0, chunk);
            return data.ToArray();
        }
    }

    /// <summary>Builds the tokens of one reply.</summary>
    internal sealed class TdsWriter
    {
        private readonly MemoryStream _buffer = new MemoryStream();
        private readonly BinaryWriter _w;
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        public TdsWriter() { _w = new BinaryWriter(_buffer, Encoding.Unicode); }

        public byte[] ToArray() => _buffer.ToArray();

        private void BVarChar(string text)
        {
            _w.Write((byte)text.Length);
            _w.Write(Encoding.Unicode.GetBytes(text));
        }

        /// <summary>A token whose body follows its 2-byte length.</summary>
        private TdsWriter Token(byte token, Action<BinaryWriter> body)
        {
            var inner = new MemoryStream();
            body(new BinaryWriter(inner, Encoding.Unicode));
            _w.Write(token);
            _w.Write((ushort)inner.Length);
            _w.Write(inner.ToArray());
            return this;
        }

        public TdsWriter EnvChange(byte type, string newValue, string oldValue) => Token(0xE3, w =>
        {
            w.Write(type);
            foreach (var value in new[] { newValue, oldValue })
            {
                w.Write((byte)value.Length);
                w.Write(Encoding.Unicode.GetBytes(value));
            }
        });

        /// <summary>
        /// The collation sent is always the same five bytes, for the database and for every text
        /// column, whatever MariaDB uses. SQL Server sends each column's own collation.
        /// </summary>
        public TdsWriter EnvChangeCollation() => Token(0xE3, w =>
        {
            w.Write((byte)7);
            w.Write((byte)5);
            w.Write(Collation);
            w.Write((byte)0);
        });

        public TdsWriter LoginAck() => Token(0xAD, w =>
        {
            w.Write((byte)1);
            // The TDS version acknowledged is always 7.4 and the server version always 11.0,
            // whatever the client sent. SQL Server answers with its own version and the highest
            // TDS version both sides support.
            w.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            const string name = "SQL Server stand-in on MariaDB";
            w.Write((byte)name.Length);
            w.Write(Encoding.Unicode.GetBytes(name));
            w.Write(new byte[] { 11, 0, 0, 0 });
        });

        public TdsWriter Error(int number, byte severity, string message)
        {
            return Token(0xAA, w =>
            {
                w.Write(number);
                w.Write((byte)1);
                w.Write(severity);
                w.Write((ushort)message.Length);
                w.Write(Encoding.Unicode.GetBytes(message));
                w.Write((byte)0);
                w.Write((byte)0);
                // The line number is always 1, the state is always 1, and the server and procedure
                // names are empty. SQL Server reports the line that failed.
                w.Write(1);
            });
        }

        public TdsWriter Done(ushort status, ushort command, long rowCount, byte token = 0xFD)
        {
            _w.Write(token);
            _w.Write(status);
            _w.Write(command);
            _w.Write(rowCount);
            return this;
        }

        public TdsWriter ReturnStatus(int value)
        {
            _w.Write((byte)0x79);
            _w.Write(value);
            return this;
        }

        /// <summary>COLMETADATA and one ROW token a row; each column's TDS type follows its .NET type.</summary>
        public TdsWriter Results(ResultSet result)
        {
            var columns = result.Types.Length;
            var long_ = new bool[columns];
            var scale = new byte[columns];
            _w.Write((byte)0x81);
            _w.Write((ushort)columns);
            for (var c = 0; c < columns; c++)
            {
                // Date and time columns always go out as datetime2(7) and text columns as
                // nvarchar, so the client sees a SQL Server datetime or varchar column with
                // another type.
                var type = result.Types[c];
                _w.Write(0);
                // Every column is flagged nullable with user type 0, whatever MariaDB knows of it.
                // SQL Server reports each column's real nullability.
                _w.Write((ushort)0x0001);
                if (type == typeof(bool)) { _w.Write((byte)0x68); _w.Write((byte)1); }
                else if (type == typeof(byte)) { _w.Write((byte)0x26); _w.Write((byte)1); }
                else if (type == typeof(sbyte) || type == typeof(short)) { _w.Write((byte)0x26); _w.Write((byte)2); }
                else if (type == typeof(ushort) || type == typeof(int) || type == typeof(object) || type == typeof(DBNull)) { _w.Write((byte)0x26); _w.Write((byte)4); }
                else if (type == typeof(uint) || type == typeof(long) || type == typeof(ulong)) { _w.Write((byte)0x26); _w.Write((byte)8); }
                else if (type == typeof(float)) { _w.Write((byte)0x6D); _w.Write((byte)4); }
                else if (type == typeof(double)) { _w.Write((byte)0x6D); _w.Write((byte)8); }
                else if (type == typeof(Guid)) { _w.Write((byte)0x24); _w.Write((byte)16); }
                else if (type == typeof(DateTime)) { _w.Write((byte)0x2A); _w.Write((byte)7); }
                else if (type == typeof(TimeSpan)) { _w.Write((byte)0x29); _w.Write((byte)7); }
                else if (type == typeof(decimal))
                {
                    scale[c] = (byte)result.Rows.Select(row => row[c] is decimal d ? (decimal.GetBits(d)[3] >> 16) & 0xFF : 0).DefaultIfEmpty(0).Max();
                    _w.Write((byte)0x6A); _w.Write((byte)17); _w.Write((byte)38); _w.Write(scale[c]);
                }
                else if (type == typeof(byte[]))
                {
                    long_[c] = result.Rows.Any(row => row[c] is byte[] b && b.Length > 8000);
                    _w.Write((byte)0xA5); _w.Write(long_[c] ? (ushort)0xFFFF : (ushort)8000);
                }
                else
                {
                    long_[c] = result.Rows.Any(row => !(row[c] is DBNull) && Convert.ToString(row[c]).Length > 4000);
                    _w.Write((byte)0xE7); _w.Write(long_[c] ? (ushort)0xFFFF : (ushort)8000); _w.Write(Collation);
                }
                BVarChar(result.Names[c]);
            }
            foreach (var row in result.Rows)
            {
                _w.Write((byte)0xD1);
                for (var c = 0; c < columns; c++) WriteValue(result.Types[c], row[c], long_[c], scale[c]);
            }
            return this;
        }

        private void WriteValue(Type type, object value, bool plp, byte scale)
        {
            var isNull = value == null || value is DBNull;
            if (type == typeof(byte[]) || !(type.IsValueType || type == typeof(object) || type == typeof(DBNull)))
            {
                var bytes = isNull ? null : value as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(value));
                if (plp)
                {
                    if (bytes == null) { _w.Write(ulong.MaxValue); return; }
                    _w.Write((ulong)bytes.Length);
                    if (bytes.Length > 0) { _w.Write(bytes.Length); _w.Write(bytes); }
                    _w.Write(0);
                }
                else if (bytes == null) _w.Write((ushort)0xFFFF);
                else { _w.Write((ushort)bytes.Length); _w.Write(bytes); }
                return;
            }
            if (isNull) { _w.Write((byte)0); return; }
            if (type == typeof(bool)) { _w.Write((byte)1); _w.Write((bool)value ? (byte)1 : (byte)0); }
            else if (type == typeof(byte)) { _w.Write((byte)1); _w.Write((byte)value); }
            else if (type == typeof(sbyte) || type == typeof(short)) { _w.Write((byte)2); _w.Write(Convert.ToInt16(value)); }
            else if (type == typeof(ushort) || type == typeof(int) || type == typeof(object) || type == typeof(DBNull)) { _w.Write((byte)4); _w.Write(Convert.ToInt32(value)); }
            else if (type == typeof(uint) || type == typeof(long) || type == typeof(ulong)) { _w.Write((byte)8); _w.Write(Convert.ToInt64(value)); }
            else if (type == typeof(float)) { _w.Write((byte)4); _w.Write((float)value); }
            else if (type == typeof(double)) { _w.Write((byte)8); _w.Write((double)value); }
            else if (type == typeof(Guid)) { _w.Write((byte)16); _w.Write(((Guid)value).ToByteArray()); }
            else if (type == typeof(DateTime))
            {
                var date = (DateTime)value;
                _w.Write((byte)8);
                WriteTime(date.TimeOfDay.Ticks);
                var days = (int)(date.Date.Ticks / TimeSpan.TicksPerDay);
                _w.Write(new[] { (byte)days, (byte)(days >> 8), (byte)(days >> 16) });
            }
            else if (type == typeof(TimeSpan)) { _w.Write((byte)5); WriteTime(((TimeSpan)value).Ticks); }
            else if (type == typeof(decimal))
            {
                var scaled = Math.Round((decimal)value, scale) * (decimal)Math.Pow(10, scale);
                var bits = decimal.GetBits(decimal.Truncate(scaled));
                _w.Write((byte)17);
                _w.Write(scaled < 0 ? (byte)0 : (byte)1);
                _w.Write(bits[0]); _w.Write(bits[1]); _w.Write(bits[2]); _w.Write(0);
            }
        }

        private void WriteTime(long ticks)
        {
            for (var i = 0; i < 5; i++) _w.Write((byte)(ticks >> (8 * i)));
        }
    }
}
