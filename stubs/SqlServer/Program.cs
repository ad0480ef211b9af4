// Stand-in for SQL Server, holding 001's meta database: a small TDS 7.4 server on 127.0.0.1 that
// accepts a login without encryption and hands the work to an in-memory SQLite database. The
// database is built from the schema file that 001 ships; its stored procedures are kept as written
// and their bodies run statement by statement in SQLite. It serves SQL batches, parameterized
// commands (sp_executesql) and stored procedure calls, with only the packet and token types that
// System.Data.SqlClient sends and reads.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public static class Program
    {
        private static readonly SqliteConnection database = new SqliteConnection("Data Source=:memory:");
        private static readonly Dictionary<string, Procedure> procedures = new Dictionary<string, Procedure>(StringComparer.OrdinalIgnoreCase);

        public static void Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("Usage: SqlServer <port> <schema.sql> [data.sql ...]");
                return;
            }
            database.Open();
            foreach (var batch in args.Skip(1).SelectMany(file => Regex.Split(File.ReadAllText(file), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase)))
            {
                var procedure = Procedure.Parse(batch);
                if (procedure != null) procedures[procedure.Name] = procedure;
                else if (batch.Trim().Length > 0) Execute(ToSqlite(batch), new Dictionary<string, object>(), null);
            }
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("Listening on 127.0.0.1:{0}", args[0]);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        /// <summary>The T-SQL table syntax that SQLite spells differently.</summary>
        private static string ToSqlite(string sql)
        {
            sql = Regex.Replace(sql, @"\bINT\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+NOT\s+NULL\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
            return Regex.Replace(sql, @"\(\s*MAX\s*\)", string.Empty, RegexOptions.IgnoreCase);
        }

        private class Procedure
        {
            public string Name;
            public List<KeyValuePair<string, string>> Parameters = new List<KeyValuePair<string, string>>();
            public string Body;

            public static Procedure Parse(string batch)
            {
                var match = Regex.Match(batch, @"CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?(.*?)\bAS\s+BEGIN\b(.*)\bEND\s*$", RegexOptions.Singleline | RegexOptions.IgnoreCase);
                if (!match.Success) return null;
                var procedure = new Procedure { Name = match.Groups[1].Value, Body = match.Groups[3].Value };
                foreach (Match parameter in Regex.Matches(match.Groups[2].Value, @"(@\w+)\s+[\w\(\), ]+?(?:=\s*(NULL|-?\d+|'[^']*'))?\s*(?:,|$)", RegexOptions.IgnoreCase))
                {
                    procedure.Parameters.Add(new KeyValuePair<string, string>(parameter.Groups[1].Value, parameter.Groups[2].Success ? parameter.Groups[2].Value : null));
                }
                return procedure;
            }
        }

        private class ResultSet
        {
            public List<string> Names = new List<string>();
            public List<string> Types = new List<string>();
            public List<object[]> Rows = new List<object[]>();
        }

        /// <summary>Runs SQL in SQLite under one lock; each statement that returns columns adds a result set.</summary>
        private static int Execute(string sql, Dictionary<string, object> parameters, List<ResultSet> results)
        {
            lock (database)
            {
                using (var command = database.CreateCommand())
                {
                    command.CommandText = sql;
                    foreach (var parameter in parameters) command.Parameters.AddWithValue(parameter.Key, parameter.Value ?? DBNull.Value);
                    using (var reader = command.ExecuteReader())
                    {
                        do
                        {
                            if (reader.FieldCount == 0 || results == null) continue;
                            var result = new ResultSet();
                            for (var i = 0; i < reader.FieldCount; i++)
                            {
                                result.Names.Add(reader.GetName(i));
                                result.Types.Add(reader.GetDataTypeName(i).ToUpperInvariant());
                            }
                            while (reader.Read())
                            {
                                var row = new object[reader.FieldCount];
                                reader.GetValues(row);
                                result.Rows.Add(row);
                            }
                            results.Add(result);
                        } while (reader.NextResult());
                        return reader.RecordsAffected;
                    }
                }
            }
        }

        private static void Serve(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                var connection = new Connection(stream);
                try
                {
                    while (true)
                    {
                        var type = connection.ReadMessage(out var message);
                        if (type < 0) return;
                        connection.Handle(type, message);
                    }
                }
                catch (IOException) { }
                catch (Exception ex) { Console.WriteLine("Connection closed: " + ex.Message); }
            }
        }

        private class Connection
        {
            private readonly NetworkStream stream;
            private int packetSize = 4096;
            private readonly MemoryStream output = new MemoryStream();
            private readonly BinaryWriter w;

            public Connection(NetworkStream stream)
            {
                this.stream = stream;
                w = new BinaryWriter(output, Encoding.Unicode);
            }

            /// <summary>Reads packets up to the end of a message; -1 when the client has gone.</summary>
            public int ReadMessage(out byte[] message)
            {
                var body = new MemoryStream();
                int type;
                while (true)
                {
                    var header = ReadExactly(8);
                    if (header == null) { message = null; return -1; }
                    type = header[0];
                    var length = (header[2] << 8) | header[3];
                    body.Write(ReadExactly(length - 8));
                    if ((header[1] & 0x01) != 0) break;
                }
                message = body.ToArray();
                return type;
            }

            private byte[] ReadExactly(int count)
            {
                var buffer = new byte[count];
                for (var read = 0; read < count;)
                {
                    var n = stream.Read(buffer, read, count - read);
                    if (n == 0) return null;
                    read += n;
                }
                return buffer;
            }

            public void Handle(int type, byte[] message)
            {
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(message); break;
                    case 0x01: Batch(message); break;
                    case 0x03: Rpc(message); break;
                    // Messages are answered one at a time, so when an attention is read no batch
                    // is still running; SQL Server would stop the batch in progress before this
                    // acknowledgement.
                    case 0x06: Done(0xFD, 0x20, 0); Send(); break;
                    // Message types not listed here, such as the transaction manager requests that
                    // SqlTransaction sends, get an error reply, whereas SQL Server carries them
                    // out.
                    default: Error("Unsupported TDS message type " + type + "."); Done(0xFD, 0x02, 0); Send(); break;
                }
            }

            /// <summary>
            /// The client's PRELOGIN options are never read and the reply always says encryption is
            /// not supported, so a client that requires encryption fails to connect, where SQL
            /// Server would set up TLS.
            /// </summary>
            private void PreLogin()
            {
                // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, then the terminator.
                var options = new[] { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
                var offset = options.Length * 5 + 1;
                for (var i = 0; i < options.Length; i++)
                {
                    w.Write((byte)i);
                    w.Write((byte)(offset >> 8)); w.Write((byte)offset);
                    w.Write((byte)(options[i].Length >> 8)); w.Write((byte)options[i].Length);
                    offset += options[i].Length;
                }
                w.Write((byte)0xFF);
                foreach (var option in options) w.Write(option);
                Send();
            }

            /// <summary>
            /// No user name or password is checked, so every login succeeds, where SQL Server
            /// rejects bad credentials with error 18456.
            /// </summary>
            private void Login(byte[] message)
            {
                packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(message, 12)));
                // The current database is always reported as master, whatever database the login
                // names; SQL Server switches to the database that was asked for.
                EnvChange(1, "master", "master");
                var collation = new MemoryStream();
                collation.WriteByte(7);
                collation.WriteByte(5); collation.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 });
                collation.WriteByte(0);
                w.Write((byte)0xE3); w.Write((ushort)collation.Length); w.Write(collation.ToArray());
                EnvChange(4, packetSize.ToString(), "4096");
                var program = Encoding.Unicode.GetBytes("SQL stand-in");
                w.Write((byte)0xAD);
                w.Write((ushort)(1 + 4 + 1 + program.Length + 4));
                w.Write((byte)1);
                w.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
                w.Write((byte)(program.Length / 2)); w.Write(program);
                w.Write(new byte[] { 15, 0, 0x07, 0xD0 });
                Done(0xFD, 0, 0);
                Send();
            }

            private void EnvChange(byte type, string newValue, string oldValue)
            {
                w.Write((byte)0xE3);
                w.Write((ushort)(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2));
                w.Write(type);
                BVarChar(newValue);
                BVarChar(oldValue);
            }

            private void BVarChar(string value)
            {
                w.Write((byte)value.Length);
                w.Write(Encoding.Unicode.GetBytes(value));
            }

            private static int SkipHeaders(byte[] message)
            {
                // ALL_HEADERS: its total length comes first.
                return BitConverter.ToInt32(message, 0);
            }

            private void Batch(byte[] message)
            {
                var start = SkipHeaders(message);
                var sql = Encoding.Unicode.GetString(message, start, message.Length - start);
                // Batch text goes to SQLite as sent, without even the ToSqlite rewrites, so only
                // statements that SQLite itself accepts run.
                Run(sql, new Dictionary<string, object>(), false);
                Send();
            }

            private void Rpc(byte[] message)
            {
                var r = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
                r.BaseStream.Position = SkipHeaders(message);
                var nameLength = r.ReadUInt16();
                // A procedure sent by id is only recognised when the id is 10 (sp_executesql); any
                // other id becomes "?" and gets the could-not-find error, where SQL Server runs
                // it.
                var name = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
                r.ReadUInt16(); // option flags
                var values = new List<KeyValuePair<string, object>>();
                var defaults = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                while (r.BaseStream.Position < r.BaseStream.Length)
                {
                    var parameterName = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                    var status = r.ReadByte();
                    var value = ReadValue(r);
                    // A parameter sent with the default flag takes the procedure's default.
                    if ((status & 0x02) != 0) defaults.Add(parameterName);
                    else values.Add(new KeyValuePair<string, object>(parameterName, value));
                }

                if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    var sql = (string)values[0].Value;
                    Run(sql, values.Skip(2).ToDictionary(v => v.Key, v => v.Value), true);
                }
                else if (procedures.TryGetValue(name, out var procedure))
                {
                    var arguments = new Dictionary<string, object>();
                    foreach (var parameter in procedure.Parameters)
                    {
                        var given = values.FirstOrDefault(v => string.Equals(v.Key, parameter.Key, StringComparison.OrdinalIgnoreCase));
                        if (given.Key != null) arguments[parameter.Key] = given.Value;
                        else if (parameter.Value != null) arguments[parameter.Key] = Literal(parameter.Value);
                        else
                        {
                            Error("Procedure or function '" + name + "' expects parameter '" + parameter.Key + "', which was not supplied.", 201);
                            Done(0xFE, 0x02, 0);
                            Send();
                            return;
                        }
                    }
                    Run(procedure.Body, arguments, true);
                }
                else
                {
                    Error("Could not find stored procedure '" + name + "'.", 2812);
                    Done(0xFE, 0x02, 0);
                }
                Send();
            }

            private static object Literal(string text)
            {
                if (text.Equals("NULL", StringComparison.OrdinalIgnoreCase)) return null;
                if (text.StartsWith("'")) return text.Substring(1, text.Length - 2);
                return long.Parse(text, CultureInfo.InvariantCulture);
            }

            /// <summary>Runs SQL and writes its result sets, then the closing DONE (or DONEPROC for an RPC).</summary>
            private void Run(string sql, Dictionary<string, object> parameters, bool rpc)
            {
                var results = new List<ResultSet>();
                int affected;
                try
                {
                    affected = Execute(sql, parameters, results);
                }
                catch (SqliteException ex)
                {
                    Error(ex.Message, 50000);
                    Done(rpc ? (byte)0xFE : (byte)0xFD, 0x02, 0);
                    return;
                }
                foreach (var result in results)
                {
                    WriteResult(result);
                    Done(rpc ? (byte)0xFF : (byte)0xFD, 0x11, result.Rows.Count);
                }
                if (rpc)
                {
                    // The return status is always 0 and no output parameter values are sent back,
                    // so output parameters keep their input values on the client, unlike SQL
                    // Server, which returns the procedure's RETURN value and its output values.
                    w.Write((byte)0x79); w.Write(0);
                    Done(0xFE, 0x10, Math.Max(affected, 0));
                }
                else
                {
                    Done(0xFD, 0x10, Math.Max(affected, 0));
                }
            }

            private void Done(byte token, ushort status, long count)
            {
                w.Write(token); w.Write(status); w.Write((ushort)0xC1); w.Write(count);
            }

            private void Error(string text, int number = 50000)
            {
                var server = Encoding.Unicode.GetBytes("stand-in");
                var body = new MemoryStream();
                var b = new BinaryWriter(body, Encoding.Unicode);
                b.Write(number); b.Write((byte)1); b.Write((byte)16);
                b.Write((ushort)text.Length); b.Write(Encoding.Unicode.GetBytes(text));
                b.Write((byte)(server.Length / 2)); b.Write(server);
                b.Write((byte)0);
                b.Write(1);
                w.Write((byte)0xAA); w.Write((ushort)body.Length); w.Write(body.ToArray());
            }

            // Column kinds sent back: int, bigint, bit, float, datetime, nvarchar(max), varbinary(max).
            private static string KindOf(ResultSet result, int column)
            {
                var declared = result.Types[column];
                if (declared.Contains("BIGINT")) return "bigint";
                if (declared.Contains("BIT")) return "bit";
                if (declared.Contains("INT")) return "int";
                if (declared.Contains("DATE")) return "datetime";
                if (declared.Contains("BINARY") || declared.Contains("BLOB")) return "binary";
                if (declared.Contains("REAL") || declared.Contains("FLOA") || declared.Contains("DOUB")) return "float";
                return "text";
            }

            private void WriteResult(ResultSet result)
            {
                var kinds = Enumerable.Range(0, result.Names.Count).Select(i => KindOf(result, i)).ToArray();
                w.Write((byte)0x81); w.Write((ushort)result.Names.Count);
                for (var i = 0; i < result.Names.Count; i++)
                {
                    // Every column is described as nullable, even a NOT NULL one, so the
                    // metadata's allow-null flags differ from SQL Server's.
                    w.Write(0); w.Write((ushort)0x0001); // user type; nullable
                    switch (kinds[i])
                    {
                        case "int": w.Write((byte)0x26); w.Write((byte)4); break;
                        case "bigint": w.Write((byte)0x26); w.Write((byte)8); break;
                        case "bit": w.Write((byte)0x68); w.Write((byte)1); break;
                        case "float": w.Write((byte)0x6D); w.Write((byte)8); break;
                        case "datetime": w.Write((byte)0x6F); w.Write((byte)8); break;
                        case "binary": w.Write((byte)0xA5); w.Write((ushort)0xFFFF); break;
                        // Any column that is not numeric, date or binary is described as
                        // nvarchar(max) with one fixed collation, whatever its declared length and
                        // type, where SQL Server describes the declared type.
                        default: w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
                    }
                    BVarChar(result.Names[i]);
                }
                foreach (var row in result.Rows)
                {
                    w.Write((byte)0xD1);
                    for (var i = 0; i < row.Length; i++) WriteValue(kinds[i], row[i]);
                }
            }

            private void WriteValue(string kind, object value)
            {
                var isNull = value == null || value is DBNull;
                switch (kind)
                {
                    case "int": if (isNull) w.Write((byte)0); else { w.Write((byte)4); w.Write(Convert.ToInt32(value)); } break;
                    case "bigint": if (isNull) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToInt64(value)); } break;
                    case "bit": if (isNull) w.Write((byte)0); else { w.Write((byte)1); w.Write((byte)(Convert.ToInt64(value) != 0 ? 1 : 0)); } break;
                    case "float": if (isNull) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToDouble(value)); } break;
                    case "datetime":
                        if (isNull) { w.Write((byte)0); break; }
                        var date = DateTime.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
                        var time = date - date.Date;
                        w.Write((byte)8); w.Write((int)(date.Date - new DateTime(1900, 1, 1)).TotalDays); w.Write((uint)Math.Round(time.TotalMilliseconds * 0.3));
                        break;
                    default:
                        if (isNull) { w.Write(ulong.MaxValue); break; }
                        var bytes = kind == "binary" ? (byte[])value : Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture));
                        w.Write((ulong)bytes.Length);
                        if (bytes.Length > 0) { w.Write(bytes.Length); w.Write(bytes); }
                        w.Write(0);
                        break;
                }
            }

            /// <summary>Reads one RPC parameter value after its TYPE_INFO; null for SQL NULL.</summary>
            private static object ReadValue(BinaryReader r)
            {
                var type = r.ReadByte();
                switch (type)
                {
                    case 0x26: // INTN
                    case 0x68: // BITN
                    case 0x6D: // FLTN
                    case 0x6F: // DATETIMEN
                        r.ReadByte();
                        var length = r.ReadByte();
                        if (length == 0) return null;
                        var data = r.ReadBytes(length);
                        if (type == 0x68) return data[0] != 0;
                        if (type == 0x6D) return length == 4 ? BitConverter.ToSingle(data, 0) : BitConverter.ToDouble(data, 0);
                        if (type == 0x6F)
                        {
                            // smalldatetime: days and minutes; datetime: days and 300ths of a second.
                            var date = length == 4
                                ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                                : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, 4) / 0.3));
                            return date.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
                        }
                        return length == 1 ? data[0] : length == 2 ? BitConverter.ToInt16(data, 0) : length == 4 ? BitConverter.ToInt32(data, 0) : (object)BitConverter.ToInt64(data, 0);
                    case 0xE7: // NVARCHAR
                    case 0xA7: // VARCHAR
                    case 0xA5: // VARBINARY
                        var maxLength = r.ReadUInt16();
                        if (type != 0xA5) r.ReadBytes(5);
                        var bytes = maxLength == 0xFFFF ? ReadPlp(r) : ReadShortLength(r);
                        if (bytes == null) return null;
                        if (type == 0xA5) return bytes;
                        return type == 0xE7 ? Encoding.Unicode.GetString(bytes) : Encoding.UTF8.GetString(bytes);
                    case 0x63: // NTEXT
                        r.ReadInt32(); r.ReadBytes(5);
                        var textLength = r.ReadInt32();
                        return textLength < 0 ? null : Encoding.Unicode.GetString(r.ReadBytes(textLength));
                    default:
                        // An unsupported parameter type ends the connection, because Serve catches
                        // the exception and returns; SQL Server would reply with an error and keep
                        // the connection open.
                        throw new NotSupportedException("Unsupported parameter type 0x" + type.ToString("X2") + ".");
                }
            }

            private static byte[] ReadShortLength(BinaryReader r)
            {
                var length = r.ReadUInt16();
                return length == 0xFFFF ? null : r.ReadBytes(length);
            }

            private static byte[] ReadPlp(BinaryReader r)
            {
                if (r.ReadUInt64() == ulong.MaxValue) return null;
                var data = new MemoryStream();
                for (var chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32()) data.Write(r.ReadBytes((int)chunk));
                return data.ToArray();
            }

            /// <summary>Sends what was written as one message of type 4, in packets of the agreed size.</summary>
            private void Send()
            {
                var data = output.ToArray();
                output.SetLength(0);
                var chunk = packetSize - 8;
                var packetId = 1;
                for (var offset = 0; offset < data.Length || offset == 0; offset += chunk)
                {
                    var length = Math.Min(chunk, data.Length - offset);
                    var last = offset + length >= data.Length;
                    var header = new byte[] { 4, (byte)(last ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, (byte)packetId++, 0 };
                    stream.Write(header);
                    stream.Write(data, offset, length);
                    if (last) break;
                }
            }
        }
    }
}
