// SqlServerStub: a stand-in for Microsoft SQL Server.
//
// The real SQL Server can't be had where this project is built and tested, so this small console
// program speaks just enough of the TDS protocol ([MS-TDS]) for the program's SqlClient code to run
// against it. It keeps an in-memory, case-insensitive set of database names ("master" is always
// there; nothing is written to disk) and supports:
//   - PRELOGIN, answered with ENCRYPT_NOT_SUP, so the client never starts TLS;
//   - LOGIN7 to a held database (an empty name means master); any other database fails with
//     errors 4060 and 18456 as SQL Server does, and the connection is closed;
//   - SQL batches holding one of these statements (X plain or bracketed as [X]):
//       SELECT COUNT(*) FROM sys.databases WHERE name = N'X'   (one int row: 1 or 0)
//       CREATE DATABASE X                                       (error 1801 if held)
//       DROP DATABASE X                                         (3701 if not held, 3708 for master)
//       DBCC SHRINKDATABASE (X)                                 (911 if not held)
//       SET <option> <value> [; SET ...]                        (accepted, no effect)
//     anything else fails with error 102 (incorrect syntax);
//   - ATTENTION (cancel), answered with DONE_ATTN; RPC and other requests fail with an error.
// Messages spread over several packets, the reset-connection bit of pooled connections and the
// negotiated packet size are honoured. Several clients are served at once, one thread each.
//
// Usage: SqlServerStub <port>    listens on 127.0.0.1:<port> until killed.

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServerStub
{
    /// <summary>Accepts connections and holds the database names shared by all connections.</summary>
    internal static class Program
    {
        private static readonly HashSet<string> databases = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "master" };
        private static int lastSpid = 50;

        private static int Main(string[] args)
        {
            if (args.Length != 1 || !int.TryParse(args[0], out int port) || port < 1 || port > 65535)
            {
                Console.Error.WriteLine("usage: SqlServerStub <port>");
                return 2;
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine($"SqlServerStub listening on 127.0.0.1:{port}");
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var connection = new ClientConnection(client, Interlocked.Increment(ref lastSpid));
                new Thread(connection.Run) { IsBackground = true }.Start();
            }
        }

        public static bool HasDatabase(string name)
        {
            lock (databases) return databases.Contains(name);
        }

        public static bool AddDatabase(string name)
        {
            lock (databases) return databases.Add(name);
        }

        public static bool RemoveDatabase(string name)
        {
            lock (databases) return databases.Remove(name);
        }
    }

    /// <summary>One client connection: reads TDS messages and answers them with token streams.</summary>
    internal sealed class ClientConnection
    {
        // Packet types and status bits ([MS-TDS] 2.2.3.1).
        private const byte SqlBatch = 0x01, Rpc = 0x03, TabularResult = 0x04, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;
        private const byte EndOfMessage = 0x01, IgnoreEvent = 0x02, ResetConnection = 0x08, ResetConnectionSkipTran = 0x10;

        // Tokens and DONE status bits ([MS-TDS] 2.2.7).
        private const byte ColMetadata = 0x81, ErrorToken = 0xAA, InfoToken = 0xAB, LoginAck = 0xAD, Row = 0xD1, EnvChange = 0xE3, DoneToken = 0xFD;
        private const ushort DoneFinal = 0x00, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        private const ushort SelectCommand = 0xC1;

        private const string ServerName = "SqlServerStub";
        private static readonly byte[] ServerVersion = { 15, 0, 0x07, 0xD0 };        // 15.0.2000
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS

        private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;
        private const string Name = @"(?:\[(?<bracketed>(?:[^\]]|\]\])+)\]|(?<plain>[\w@#$]+))";
        private const string End = @"\s*;?\s*$";
        private static readonly Regex CountQuery = new Regex(
            @"^\s*SELECT\s+COUNT\s*\(\s*\*\s*\)\s+FROM\s+(?:master\.)?sys\.databases\s+WHERE\s+name\s*=\s*N?'(?<quoted>(?:[^']|'')*)'" + End, Options);
        private static readonly Regex CreateStatement = new Regex(@"^\s*CREATE\s+DATABASE\s+" + Name + End, Options);
        private static readonly Regex DropStatement = new Regex(@"^\s*DROP\s+DATABASE\s+" + Name + End, Options);
        private static readonly Regex ShrinkStatement = new Regex(
            @"^\s*DBCC\s+SHRINKDATABASE\s*\(\s*" + Name + @"\s*(?:,\s*\d+\s*)?\)" + End, Options);
        private static readonly Regex SetStatement = new Regex(@"^\s*SET\s+\w+(?:\s*,\s*\w+)*(?:\s+[\w-]+)+\s*$", Options);
        private static readonly Regex FirstWord = new Regex(@"[^\s;(),]+", Options);

        private readonly TcpClient client;
        private readonly NetworkStream stream;
        private readonly int spid;
        private int packetSize = 4096;
        private bool loggedIn;

        public ClientConnection(TcpClient client, int spid)
        {
            this.client = client;
            this.spid = spid;
            stream = client.GetStream();
        }

        public void Run()
        {
            try
            {
                using (client)
                {
                    while (ReadMessage(out byte type, out byte status, out byte[] data) && Handle(type, status, data))
                    {
                    }
                }
            }
            catch (IOException)
            {
                // The client went away abruptly; only this connection ends.
            }
            catch (Exception e)
            {
                Console.Error.WriteLine($"spid {spid}: {e.GetType().Name}: {e.Message}");
                client.Close();
            }
        }

        /// <summary>Answers one message; false closes the connection.</summary>
        private bool Handle(byte type, byte status, byte[] data)
        {
            switch (type)
            {
                case PreLogin when !loggedIn:
                    Send(PreLoginResponse());
                    return true;
                case Login7 when !loggedIn:
                    return Login(data);
                case SqlBatch when loggedIn:
                    string sql = BatchText(data);
                    Console.WriteLine($"spid {spid}: {sql}");
                    Send(Tokens(w =>
                    {
                        AcknowledgeReset(w, status);
                        Execute(w, sql);
                    }));
                    return true;
                case Attention when loggedIn:
                    Send(Tokens(w => Done(w, DoneAttention, 0, 0)));
                    return true;
                case byte _ when loggedIn:
                    string request = type == Rpc ? "Could not find stored procedure '" + ProcedureName(data) + "'." : $"Request type {type} is not supported.";
                    Send(Tokens(w =>
                    {
                        AcknowledgeReset(w, status);
                        Fail(w, type == Rpc ? 2812 : 50000, 62, 16, request);
                    }));
                    return true;
                default:
                    return false;
            }
        }

        private static byte[] PreLoginResponse()
        {
            var options = new (byte Token, byte[] Value)[]
            {
                (0x00, new byte[] { ServerVersion[0], ServerVersion[1], ServerVersion[2], ServerVersion[3], 0, 0 }), // VERSION
                (0x01, new byte[] { 0x02 }), // ENCRYPTION: ENCRYPT_NOT_SUP
                (0x02, new byte[] { 0x00 }), // INSTOPT: the instance name matches
                (0x03, new byte[0]),         // THREADID: empty from a server
                (0x04, new byte[] { 0x00 }), // MARS: off
            };
            return Tokens(w =>
            {
                int offset = options.Length * 5 + 1;
                foreach (var option in options)
                {
                    w.Write(option.Token);
                    WriteBigEndian(w, (ushort)offset);
                    WriteBigEndian(w, (ushort)option.Value.Length);
                    offset += option.Value.Length;
                }
                w.Write((byte)0xFF);
                foreach (var option in options)
                {
                    w.Write(option.Value);
                }
            });
        }

        private bool Login(byte[] data)
        {
            // The fixed part of LOGIN7 holds the packet size at byte 8 and (offset, length) pairs of
            // UCS-2 strings: the user name at byte 40, the database at byte 68 ([MS-TDS] 2.2.6.4).
            int requested = BitConverter.ToInt32(data, 8);
            string user = LoginString(data, 40);
            string database = LoginString(data, 68);
            if (database.Length == 0)
            {
                database = "master";
            }
            Console.WriteLine($"spid {spid}: login '{user}' to '{database}'");
            if (!Program.HasDatabase(database))
            {
                // SQL Server refuses the login and drops the connection.
                Send(Tokens(w =>
                {
                    Message(w, ErrorToken, 4060, 1, 11, $"Cannot open database \"{database}\" requested by the login. The login failed.");
                    Message(w, ErrorToken, 18456, 1, 14, $"Login failed for user '{user}'.");
                    Done(w, DoneError, 0, 0);
                }));
                return false;
            }
            int newSize = requested == 0 ? packetSize : Math.Max(512, Math.Min(32767, requested));
            Send(Tokens(w =>
            {
                EnvironmentChange(w, 1, database, "master");
                Message(w, InfoToken, 5701, 2, 0, $"Changed database context to '{database}'.");
                Token(w, EnvChange, b =>
                {
                    b.Write((byte)7); // SQL collation: new value as B_VARBYTE, empty old value
                    b.Write((byte)Collation.Length);
                    b.Write(Collation);
                    b.Write((byte)0);
                });
                EnvironmentChange(w, 2, "us_english", "");
                Message(w, InfoToken, 5703, 1, 0, "Changed language setting to us_english.");
                Token(w, LoginAck, b =>
                {
                    b.Write((byte)1); // interface SQL_TSQL
                    b.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 }); // TDS 7.4
                    BVarChar(b, "Microsoft SQL Server");
                    b.Write(ServerVersion);
                });
                EnvironmentChange(w, 4, newSize.ToString(), packetSize.ToString());
                Done(w, DoneFinal, 0, 0);
            }));
            packetSize = newSize;
            loggedIn = true;
            return true;
        }

        private static void Execute(BinaryWriter w, string sql)
        {
            Match match;
            if ((match = CountQuery.Match(sql)).Success)
            {
                int count = Program.HasDatabase(NameOf(match)) ? 1 : 0;
                Token(w, ColMetadata, 1, b =>
                {
                    b.Write(0u);        // user type
                    b.Write((ushort)0); // flags: not nullable
                    b.Write((byte)0x38); // INT4
                    BVarChar(b, "");    // no column name
                });
                w.Write(Row);
                w.Write(count);
                Done(w, DoneCount, SelectCommand, 1);
            }
            else if ((match = CreateStatement.Match(sql)).Success)
            {
                string name = NameOf(match);
                if (Program.AddDatabase(name))
                {
                    Done(w, DoneFinal, 0, 0);
                }
                else
                {
                    Fail(w, 1801, 3, 16, $"Database '{name}' already exists. Choose a different database name.");
                }
            }
            else if ((match = DropStatement.Match(sql)).Success)
            {
                string name = NameOf(match);
                if (string.Equals(name, "master", StringComparison.OrdinalIgnoreCase))
                {
                    Fail(w, 3708, 1, 16, $"Cannot drop the database '{name}' because it is a system database.");
                }
                else if (Program.RemoveDatabase(name))
                {
                    Done(w, DoneFinal, 0, 0);
                }
                else
                {
                    Fail(w, 3701, 1, 11, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.");
                }
            }
            else if ((match = ShrinkStatement.Match(sql)).Success)
            {
                string name = NameOf(match);
                if (Program.HasDatabase(name))
                {
                    Message(w, InfoToken, 2528, 1, 10, "DBCC execution completed. If DBCC printed error messages, contact your system administrator.");
                    Done(w, DoneFinal, 0, 0);
                }
                else
                {
                    Fail(w, 911, 1, 16, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
                }
            }
            else if (sql.Split(';').All(part => part.Trim().Length == 0 || SetStatement.IsMatch(part)))
            {
                Done(w, DoneFinal, 0, 0);
            }
            else
            {
                Fail(w, 102, 1, 15, $"Incorrect syntax near '{FirstWord.Match(sql).Value}'.");
            }
        }

        private static string NameOf(Match match)
        {
            Group group;
            if ((group = match.Groups["bracketed"]).Success)
            {
                return group.Value.Replace("]]", "]");
            }
            if ((group = match.Groups["quoted"]).Success)
            {
                return group.Value.Replace("''", "'");
            }
            return match.Groups["plain"].Value;
        }

        /// <summary>A request flagged to reset a pooled connection is acknowledged first, as SQL Server does.</summary>
        private static void AcknowledgeReset(BinaryWriter w, byte status)
        {
            if ((status & (ResetConnection | ResetConnectionSkipTran)) != 0)
            {
                Token(w, EnvChange, b => b.Write(new byte[] { 18, 0, 0 })); // RESETCONNACK, empty values
            }
        }

        private static string BatchText(byte[] data)
        {
            // Since TDS 7.2 the UCS-2 text follows ALL_HEADERS, whose first DWORD is its total length.
            int skip = data.Length >= 4 ? BitConverter.ToInt32(data, 0) : 0;
            if (skip < 4 || skip > data.Length)
            {
                skip = 0;
            }
            return Encoding.Unicode.GetString(data, skip, data.Length - skip);
        }

        private static string ProcedureName(byte[] data)
        {
            int offset = BitConverter.ToInt32(data, 0);
            int length = BitConverter.ToUInt16(data, offset);
            return length == 0xFFFF
                ? "#" + BitConverter.ToUInt16(data, offset + 2)
                : Encoding.Unicode.GetString(data, offset + 2, length * 2);
        }

        private static string LoginString(byte[] data, int position)
        {
            int offset = BitConverter.ToUInt16(data, position);
            int length = BitConverter.ToUInt16(data, position + 2);
            return Encoding.Unicode.GetString(data, offset, length * 2);
        }

        private bool ReadMessage(out byte type, out byte status, out byte[] data)
        {
            var message = new MemoryStream();
            var header = new byte[8];
            type = status = 0;
            data = null;
            bool first = true;
            while (ReadExactly(header))
            {
                int length = header[2] << 8 | header[3];
                if (length < header.Length)
                {
                    throw new InvalidDataException($"bad packet length {length}");
                }
                var payload = new byte[length - header.Length];
                if (!ReadExactly(payload))
                {
                    return false;
                }
                if (first)
                {
                    type = header[0];
                    status = header[1];
                    first = false;
                }
                message.Write(payload, 0, payload.Length);
                if ((header[1] & EndOfMessage) == 0)
                {
                    continue;
                }
                if ((header[1] & IgnoreEvent) != 0)
                {
                    // The client abandoned this message part-way: drop it and read the next one.
                    message.SetLength(0);
                    first = true;
                    continue;
                }
                data = message.ToArray();
                return true;
            }
            return false;
        }

        private bool ReadExactly(byte[] buffer)
        {
            for (int read = 0, count; read < buffer.Length; read += count)
            {
                if ((count = stream.Read(buffer, read, buffer.Length - read)) == 0)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>Sends a tabular-result message, split into packets of the negotiated size.</summary>
        private void Send(byte[] payload)
        {
            int offset = 0;
            byte packetId = 0;
            do
            {
                int chunk = Math.Min(packetSize - 8, payload.Length - offset);
                var packet = new byte[chunk + 8];
                packet[0] = TabularResult;
                packet[1] = offset + chunk == payload.Length ? EndOfMessage : (byte)0;
                packet[2] = (byte)(packet.Length >> 8);
                packet[3] = (byte)packet.Length;
                packet[4] = (byte)(spid >> 8);
                packet[5] = (byte)spid;
                packet[6] = ++packetId;
                Buffer.BlockCopy(payload, offset, packet, 8, chunk);
                stream.Write(packet, 0, packet.Length);
                offset += chunk;
            }
            while (offset < payload.Length);
        }

        private static byte[] Tokens(Action<BinaryWriter> write)
        {
            var buffer = new MemoryStream();
            using (var writer = new BinaryWriter(buffer))
            {
                write(writer);
            }
            return buffer.ToArray();
        }

        /// <summary>Writes a token whose body is prefixed by its USHORT length.</summary>
        private static void Token(BinaryWriter w, byte token, Action<BinaryWriter> body)
        {
            byte[] bytes = Tokens(body);
            w.Write(token);
            w.Write((ushort)bytes.Length);
            w.Write(bytes);
        }

        /// <summary>Writes a token whose body is prefixed by a USHORT count instead of a length.</summary>
        private static void Token(BinaryWriter w, byte token, ushort count, Action<BinaryWriter> body)
        {
            w.Write(token);
            w.Write(count);
            body(w);
        }

        private static void Message(BinaryWriter w, byte token, int number, byte state, byte severity, string text)
        {
            Token(w, token, b =>
            {
                b.Write(number);
                b.Write(state);
                b.Write(severity);
                b.Write((ushort)text.Length);
                b.Write(Encoding.Unicode.GetBytes(text));
                BVarChar(b, ServerName);
                BVarChar(b, ""); // procedure name
                b.Write(1);      // line number
            });
        }

        private static void Fail(BinaryWriter w, int number, byte state, byte severity, string text)
        {
            Message(w, ErrorToken, number, state, severity, text);
            Done(w, DoneError, 0, 0);
        }

        private static void EnvironmentChange(BinaryWriter w, byte type, string newValue, string oldValue)
        {
            Token(w, EnvChange, b =>
            {
                b.Write(type);
                BVarChar(b, newValue);
                BVarChar(b, oldValue);
            });
        }

        private static void Done(BinaryWriter w, ushort status, ushort command, long rows)
        {
            w.Write(DoneToken);
            w.Write(status);
            w.Write(command);
            w.Write(rows);
        }

        private static void BVarChar(BinaryWriter w, string text)
        {
            w.Write((byte)text.Length);
            w.Write(Encoding.Unicode.GetBytes(text));
        }

        private static void WriteBigEndian(BinaryWriter w, ushort value)
        {
            w.Write((byte)(value >> 8));
            w.Write((byte)value);
        }
    }
}
