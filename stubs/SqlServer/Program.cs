// A plain stand-in for SQL Server, which can't be had here. It listens on 127.0.0.1, speaks enough
// TDS for System.Data.SqlClient (prelogin without encryption, MARS, login, SQL batches and
// sp_executesql calls, result sets, row counts and errors) and runs each statement on MariaDB
// after the least translation of T-SQL that the suite's own statements need (Translator.cs).
// Settings come from the environment (stubs/SqlServer/start.sh loads services/services.env).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    internal sealed class Settings
    {
        public int Port = int.Parse(Get("SQLSERVER_PORT"));
        public string User = Get("SQLSERVER_USER");
        public string Password = Get("SQLSERVER_PASSWORD");
        public string MariaDbPort = Get("MARIADB_PORT");
        public string MariaDbUser = Get("MARIADB_USER");
        public string MariaDbPassword = Get("MARIADB_PASSWORD");
        public string DefaultDatabase = Get("MARIADB_DATABASE");

        private static string Get(string name) =>
            Environment.GetEnvironmentVariable(name) ?? throw new InvalidOperationException(name + " is not set (see services/services.env).");
    }

    internal static class Program
    {
        private static void Main()
        {
            var settings = new Settings();
            Backend.PrepareOwnTables(settings);
            var listener = new TcpListener(IPAddress.Loopback, settings.Port);
            listener.Start();
            Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{settings.Port}");
            // SPIDs count up from 51 and are never reused in this stub, while SQL Server reuses
            // the ids of closed sessions.
            var nextSpid = 51;
            while (true)
            {
                var client = listener.AcceptTcpClient();
                var connection = new Connection(client, settings, nextSpid++);
                new Thread(connection.Run) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>One client connection: TDS packets, either plain or inside MARS (SMP) frames.</summary>
    internal sealed class Connection
    {
        private const int PacketSize = 4096;
        private readonly TcpClient _client;
        private readonly Stream _stream;
        private readonly Settings _settings;
        private readonly int _spid;
        private readonly Dictionary<int, MarsSession> _marsSessions = new Dictionary<int, MarsSession>();
        private readonly MemoryStream _plainMessage = new MemoryStream();
        private bool _marsRequested;
        private Backend _backend;

        private sealed class MarsSession
        {
            public readonly MemoryStream Message = new MemoryStream();
            public uint Received, Sent;
        }

        public Connection(TcpClient client, Settings settings, int spid)
        {
            _client = client;
            _stream = client.GetStream();
            _settings = settings;
            _spid = spid;
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    var first = _stream.ReadByte();
                    if (first < 0) break;
                    if (first == 0x53) ReadMarsFrame(); else ReadPlainPacket((byte)first);
                }
            }
            catch (IOException) { }
            catch (Exception ex) { Console.Error.WriteLine(ex); }
            finally
            {
                _backend?.Dispose();
                _client.Close();
            }
        }

        private byte[] ReadExactly(int count)
        {
            var buffer = new byte[count];
            for (var read = 0; read < count;)
            {
                var n = _stream.Read(buffer, read, count - read);
                if (n <= 0) throw new IOException("connection closed");
                read += n;
            }
            return buffer;
        }

        private void ReadPlainPacket(byte type)
        {
            var header = ReadExactly(7);
            var length = (header[1] << 8) | header[2];
            _plainMessage.Write(ReadExactly(length - 8), 0, length - 8);
            if ((header[0] & 0x01) == 0) return;
            var payload = _plainMessage.ToArray();
            _plainMessage.SetLength(0);
            Send(Handle(type, payload), -1);
        }

        private void ReadMarsFrame()
        {
            var header = ReadExactly(15);
            var flags = header[0];
            var sid = BitConverter.ToUInt16(header, 1);
            var length = BitConverter.ToInt32(header, 3);
            var data = ReadExactly(length - 16);
            if (!_marsSessions.TryGetValue(sid, out var session)) _marsSessions[sid] = session = new MarsSession();
            if ((flags & 0x04) != 0) { _marsSessions.Remove(sid); return; }
            if ((flags & 0x08) == 0) return;
            session.Received++;
            WriteMarsFrame(sid, 0x02, session, new byte[0]);
            session.Message.Write(data, 8, data.Length - 8);
            if ((data[1] & 0x01) == 0) return;
            var payload = session.Message.ToArray();
            session.Message.SetLength(0);
            Send(Handle(data[0], payload), sid);
        }

        private void WriteMarsFrame(int sid, byte flags, MarsSession session, byte[] data)
        {
            var frame = new byte[16 + data.Length];
            frame[0] = 0x53;
            frame[1] = flags;
            BitConverter.GetBytes((ushort)sid).CopyTo(frame, 2);
            BitConverter.GetBytes(frame.Length).CopyTo(frame, 4);
            BitConverter.GetBytes(flags == 0x08 ? ++session.Sent : session.Sent).CopyTo(frame, 8);
            BitConverter.GetBytes(session.Received + 4).CopyTo(frame, 12);
            data.CopyTo(frame, 16);
            _stream.Write(frame, 0, frame.Length);
        }

        /// <summary>Sends a reply as tabular-result packets, in MARS frames when sid is not -1.</summary>
        private void Send(byte[] reply, int sid)
        {
            if (reply == null) return;
            byte packetId = 1;
            for (var offset = 0; offset < reply.Length || offset == 0; offset += PacketSize - 8)
            {
                var count = Math.Min(PacketSize - 8, reply.Length - offset);
                var packet = new byte[count + 8];
                packet[0] = 0x04;
                packet[1] = (byte)(offset + count >= reply.Length ? 0x01 : 0x00);
                packet[2] = (byte)(packet.Length >> 8);
                packet[3] = (byte)packet.Length;
                packet[4] = (byte)(_spid >> 8);
                packet[5] = (byte)_spid;
                packet[6] = packetId++;
                Array.Copy(reply, offset, packet, 8, count);
                if (sid < 0) _stream.Write(packet, 0, packet.Length);
                else WriteMarsFrame(sid, 0x08, _marsSessions[sid], packet);
                if (count == 0) break;
            }
        }

        private byte[] Handle(byte type, byte[] payload)
        {
            switch (type)
            {
                case 0x12: return PreloginReply(payload);
                case 0x10: return Login(payload);
                case 0x01: return _backend.RunBatch(Tds.ReadBatchText(payload));
                case 0x03: return _backend.RunRpc(payload);
                // This stub only acknowledges an attention with DONE_ATTN. Each request runs to
                // its end before the next packet is read, so nothing is cancelled. SQL Server
                // stops the running request.
                case 0x06: return new TdsWriter().Done(0x0020, 0, 0).ToArray();
                default:
                    return new TdsWriter().Error(40000, 16, $"The stand-in does not handle TDS packets of type 0x{type:X2}.")
                        .Done(0x0002, 0, 0).ToArray();
            }
        }

        private byte[] PreloginReply(byte[] request)
        {
            for (var i = 0; request[i] != 0xFF; i += 5)
            {
                if (request[i] != 4) continue;
                _marsRequested = request[(request[i + 1] << 8) | request[i + 2]] == 1;
            }
            // Options: version 11.0, encryption not supported, instance ok, MARS as asked.
            var options = new List<byte[]> { new byte[] { 11, 0, 0, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new[] { (byte)(_marsRequested ? 1 : 0) } };
            // The encryption option is always answered as not supported, whatever the client asks,
            // so a client that requires encryption cannot connect. SQL Server can offer TLS.
            var tokens = new byte[] { 0, 1, 2, 4 };
            var reply = new MemoryStream();
            var offset = options.Count * 5 + 1;
            for (var i = 0; i < options.Count; i++)
            {
                reply.Write(new[] { tokens[i], (byte)(offset >> 8), (byte)offset, (byte)0, (byte)options[i].Length }, 0, 5);
                offset += options[i].Length;
            }
            reply.WriteByte(0xFF);
            foreach (var option in options) reply.Write(option, 0, option.Length);
            return reply.ToArray();
        }

        private byte[] Login(byte[] login)
        {
            string Field(int at, bool password = false)
            {
                var offset = BitConverter.ToUInt16(login, at);
                var chars = BitConverter.ToUInt16(login, at + 2);
                var bytes = new byte[chars * 2];
                Array.Copy(login, offset, bytes, 0, bytes.Length);
                if (password)
                    for (var i = 0; i < bytes.Length; i++)
                    {
                        var b = bytes[i] ^ 0xA5;
                        bytes[i] = (byte)(((b & 0x0F) << 4) | (b >> 4));
                    }
                return Encoding.Unicode.GetString(bytes);
            }

            var user = Field(40);
            var database = Field(68);
            if (database.Length == 0) database = _settings.DefaultDatabase;
            var writer = new TdsWriter();
            // Only the one login from the environment is accepted, and its password is compared as
            // plain text. SQL Server checks the login against its own logins.
            if (user != _settings.User || Field(44, true) != _settings.Password)
                return writer.Error(18456, 14, $"Login failed for user '{user}'.").Done(0x0002, 0, 0).ToArray();
            try
            {
                _backend = new Backend(_settings, database);
            }
            catch (Exception ex)
            {
                return writer.Error(4060, 11, $"Cannot open database \"{database}\" requested by the login. The login failed. ({ex.Message})")
                    .Done(0x0002, 0, 0).ToArray();
            }
            // The packet size asked for in the login is never read, and the reply always sets
            // 4096. SQL Server accepts the client's size within its limits.
            return writer.EnvChange(1, database, "master")
                .EnvChangeCollation()
                .EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
                .LoginAck()
                .Done(0, 0, 0).ToArray();
        }
    }
}
