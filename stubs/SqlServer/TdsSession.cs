// Part of the SQL Server stand-in (see Program.cs): one client connection, spoken in TDS 7.4.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public class TdsSession
    {
        private const byte SqlBatch = 0x01, Rpc = 0x03, TabularResult = 0x04, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;
        private const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        private const byte IntN = 0x26, FltN = 0x6D, DateTimeN = 0x6F, NVarChar = 0xE7;
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        private static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

        private readonly TcpClient _client;
        private readonly Stream _stream;
        private readonly Server _server;
        private int _packetSize = 4096;
        private SqliteConnection _database;

        public TdsSession(TcpClient client, Server server)
        {
            _client = client;
            _stream = client.GetStream();
            _server = server;
        }

        public void Run()
        {
            try
            {
                byte type;
                byte[] message;
                while ((message = ReadMessage(out type)) != null)
                {
                    var reader = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
                    var answer = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
                    switch (type)
                    {
                        case PreLogin: AnswerPreLogin(answer); break;
                        case Login7: if (!AnswerLogin(reader, answer)) { Send(answer); return; } break;
                        case SqlBatch: SkipAllHeaders(reader); Execute(Encoding.Unicode.GetString(message, (int)reader.BaseStream.Position, message.Length - (int)reader.BaseStream.Position), new List<SqliteParameter>(), false, answer); break;
                        case Rpc: AnswerRpc(reader, answer); break;
                        // Batches here run to completion before the next message is read, so an
                        // attention cancels nothing and is only acknowledged, whereas SQL Server
                        // stops the running request.
                        case Attention: Done(answer, 0xFD, DoneAttention, 0, 0); break;
                        // Any other message type, such as a bulk load or transaction manager
                        // request, closes the connection in this stub, where SQL Server would
                        // serve it.
                        default: return;
                    }
                    Send(answer);
                }
            }
            catch (Exception ex)
            {
                // The client went away, or sent what this stand-in does not speak: that connection ends.
                Console.Error.WriteLine(ex.Message);
            }
            finally
            {
                _database?.Dispose();
                _client.Close();
            }
        }

        private byte[] ReadMessage(out byte type)
        {
            var message = new MemoryStream();
            var header = new byte[8];
            type = 0;
            while (true)
            {
                if (!ReadFully(header, 8)) return null;
                type = header[0];
                var payload = new byte[(header[2] << 8 | header[3]) - 8];
                if (!ReadFully(payload, payload.Length)) return null;
                message.Write(payload, 0, payload.Length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        private bool ReadFully(byte[] buffer, int count)
        {
            for (int read = 0, n; read < count; read += n)
            {
                if ((n = _stream.Read(buffer, read, count - read)) == 0) return false;
            }
            return true;
        }

        private void Send(BinaryWriter answer)
        {
            byte[] data = ((MemoryStream)answer.BaseStream).ToArray();
            int chunk = _packetSize - 8;
            byte packetId = 1;
            for (int offset = 0; offset < data.Length || offset == 0; offset += chunk)
            {
                int length = Math.Min(chunk, data.Length - offset);
                bool last = offset + length >= data.Length;
                var packet = new byte[length + 8];
                packet[0] = TabularResult;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((length + 8) >> 8);
                packet[3] = (byte)(length + 8);
                packet[6] = packetId++;
                Array.Copy(data, offset, packet, 8, length);
                _stream.Write(packet, 0, packet.Length);
                if (last) break;
            }
        }

        // Answers VERSION, ENCRYPTION (not supported, so nothing is encrypted), INSTOPT, THREADID
        // and MARS (off).
        private static void AnswerPreLogin(BinaryWriter answer)
        {
            byte[][] options = { new byte[] { 16, 0, 0, 0, 0, 0 }, new byte[] { 0x02 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            int offset = options.Length * 5 + 1;
            for (int token = 0; token < options.Length; token++)
            {
                answer.Write((byte)token);
                WriteBigEndian(answer, offset);
                WriteBigEndian(answer, options[token].Length);
                offset += options[token].Length;
            }
            answer.Write((byte)0xFF);
            foreach (byte[] option in options) answer.Write(option);
        }

        private bool AnswerLogin(BinaryReader login, BinaryWriter answer)
        {
            byte[] data = ((MemoryStream)login.BaseStream).ToArray();
            _packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(data, 8)));
            string user = LoginString(data, 40, false);
            string password = LoginString(data, 44, true);
            string database = LoginString(data, 68, false);
            if (database.Length == 0) database = _server.Database;

            if (!string.Equals(database, _server.Database, StringComparison.OrdinalIgnoreCase))
            {
                Error(answer, 4060, 1, 11, "Cannot open database \"" + database + "\" requested by the login. The login failed.");
            }
            if (user != _server.User || password != _server.Password || !string.Equals(database, _server.Database, StringComparison.OrdinalIgnoreCase))
            {
                Error(answer, 18456, 1, 14, "Login failed for user '" + user + "'.");
                Done(answer, 0xFD, DoneError, 0, 0);
                return false;
            }

            _database = new SqliteConnection("Data Source=" + _server.DatabaseFile);
            _database.Open();
            EnvChange(answer, 1, UsVarChar(_server.Database, true), UsVarChar("master", true));
            var collation = new byte[] { 5, 0, 0, 0, 0, 0 };
            Collation.CopyTo(collation, 1);
            EnvChange(answer, 7, collation, new byte[] { 0 });
            EnvChange(answer, 4, UsVarChar(_packetSize.ToString(CultureInfo.InvariantCulture), true), UsVarChar("4096", true));

            byte[] program = UsVarChar("Microsoft SQL Server", true);
            answer.Write((byte)0xAD);
            answer.Write((ushort)(1 + 4 + program.Length + 4));
            answer.Write((byte)1);
            answer.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            answer.Write(program);
            answer.Write(new byte[] { 16, 0, 0, 0 });
            Done(answer, 0xFD, 0, 0, 0);
            return true;
        }

        // A LOGIN7 string: an offset and a length in characters at the given place of the fixed
        // part. The password is sent scrambled: each byte has its nibbles swapped, then XOR 0xA5.
        private static string LoginString(byte[] data, int at, bool password)
        {
            int offset = BitConverter.ToUInt16(data, at), length = BitConverter.ToUInt16(data, at + 2) * 2;
            var bytes = new byte[length];
            Array.Copy(data, offset, bytes, 0, length);
            if (password)
            {
                for (int i = 0; i < length; i++)
                {
                    int b = bytes[i] ^ 0xA5;
                    bytes[i] = (byte)((b << 4 | b >> 4) & 0xFF);
                }
            }
            return Encoding.Unicode.GetString(bytes);
        }

        private static void SkipAllHeaders(BinaryReader reader)
        {
            reader.BaseStream.Position += reader.ReadInt32();
        }

        // sp_executesql: the statement, the parameter declarations, then the named values.
        private void AnswerRpc(BinaryReader reader, BinaryWriter answer)
        {
            SkipAllHeaders(reader);
            ushort nameLength = reader.ReadUInt16();
            string procedure = nameLength == 0xFFFF ? "#" + reader.ReadUInt16() : Encoding.Unicode.GetString(reader.ReadBytes(nameLength * 2));
            reader.ReadUInt16();
            var values = new List<KeyValuePair<string, object>>();
            while (reader.BaseStream.Position < reader.BaseStream.Length)
            {
                string name = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2));
                reader.ReadByte();
                values.Add(new KeyValuePair<string, object>(name, ReadValue(reader)));
            }
            // Only sp_executesql, by name or as procedure id 10, is run; SQL Server would run any
            // stored procedure or other system procedure such as sp_prepare, which here fails with
            // error 2812.
            if ((procedure != "#10" && !procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) || values.Count == 0)
            {
                Error(answer, 2812, 62, 16, "Could not find stored procedure '" + procedure + "'.");
                Done(answer, 0xFE, DoneError, 0, 0);
                return;
            }
            var parameters = new List<SqliteParameter>();
            // The declarations in the second value are ignored, so values reach SQLite with the
            // types they were sent in, where SQL Server converts each to its declared type.
            for (int i = 2; i < values.Count; i++)
            {
                parameters.Add(new SqliteParameter(values[i].Key, values[i].Value ?? DBNull.Value));
            }
            Execute((string)values[0].Value, parameters, true, answer);
        }

        private static object ReadValue(BinaryReader reader)
        {
            byte type = reader.ReadByte();
            switch (type)
            {
                case IntN:
                case FltN:
                case DateTimeN:
                    reader.ReadByte();
                    int length = reader.ReadByte();
                    if (length == 0) return null;
                    if (type == FltN) return length == 4 ? reader.ReadSingle() : reader.ReadDouble();
                    if (type == DateTimeN) return SqlEpoch.AddDays(reader.ReadInt32()).AddMilliseconds(Math.Round(reader.ReadUInt32() * 10 / 3.0));
                    return length == 1 ? reader.ReadByte() : length == 2 ? reader.ReadInt16() : length == 4 ? reader.ReadInt32() : reader.ReadInt64();
                case NVarChar:
                    ushort maxLength = reader.ReadUInt16();
                    reader.ReadBytes(5);
                    if (maxLength != 0xFFFF)
                    {
                        ushort size = reader.ReadUInt16();
                        return size == 0xFFFF ? null : Encoding.Unicode.GetString(reader.ReadBytes(size));
                    }
                    if (reader.ReadUInt64() == ulong.MaxValue) return null;
                    var text = new MemoryStream();
                    for (int chunk; (chunk = reader.ReadInt32()) != 0;) text.Write(reader.ReadBytes(chunk), 0, chunk);
                    return Encoding.Unicode.GetString(text.ToArray());
                default:
                    // Only int, float, datetime and nvarchar parameters are read; any other type,
                    // such as bit, decimal or varbinary, throws and drops the connection, where
                    // SQL Server accepts it.
                    throw new NotSupportedException("Parameter type 0x" + type.ToString("X2") + " is not supported.");
            }
        }

        // Runs a batch on SQLite: each result set goes back as COLMETADATA, ROW tokens and a DONE;
        // a SQL error goes back as an ERROR token.
        private void Execute(string sql, List<SqliteParameter> parameters, bool inProcedure, BinaryWriter answer)
        {
            byte doneToken = inProcedure ? (byte)0xFF : (byte)0xFD;
            try
            {
                using (var command = _database.CreateCommand())
                {
                    // The text goes to SQLite unchanged, so T-SQL that SQLite does not know fails,
                    // and its error number is 50000 plus the SQLite code rather than a SQL Server
                    // error number.
                    command.CommandText = sql;
                    command.Parameters.AddRange(parameters);
                    using (var reader = command.ExecuteReader())
                    {
                        do
                        {
                            if (reader.FieldCount > 0) WriteResult(reader, answer, doneToken);
                        } while (reader.NextResult());
                        if (reader.RecordsAffected >= 0) Done(answer, doneToken, DoneMore | DoneCount, 0xC3, reader.RecordsAffected);
                    }
                }
            }
            catch (SqliteException ex)
            {
                Error(answer, 50000 + ex.SqliteErrorCode, 1, 16, ex.Message);
                Done(answer, doneToken, DoneMore | DoneError, 0, 0);
            }
            if (inProcedure)
            {
                answer.Write((byte)0x79);
                answer.Write(0);
            }
            Done(answer, inProcedure ? (byte)0xFE : (byte)0xFD, 0, 0, 0);
        }

        private static void WriteResult(SqliteDataReader reader, BinaryWriter answer, byte doneToken)
        {
            var rows = new List<object[]>();
            while (reader.Read())
            {
                var row = new object[reader.FieldCount];
                reader.GetValues(row);
                rows.Add(row);
            }
            var types = new byte[reader.FieldCount];
            var sizes = new byte[reader.FieldCount];
            answer.Write((byte)0x81);
            answer.Write((ushort)types.Length);
            for (int i = 0; i < types.Length; i++)
            {
                types[i] = ColumnType(reader.GetDataTypeName(i), rows, i, out sizes[i]);
                answer.Write(0);
                answer.Write((ushort)0x0009);
                answer.Write(types[i]);
                if (types[i] == NVarChar)
                {
                    // Every text column is described as nvarchar of 8000 bytes whatever its
                    // declared length, and longer values are cut to 8000 bytes when written, where
                    // SQL Server would send nvarchar(max) values whole.
                    answer.Write((ushort)8000);
                    answer.Write(Collation);
                }
                else
                {
                    answer.Write(sizes[i]);
                }
                answer.Write(UsVarChar(reader.GetName(i), true));
            }
            foreach (object[] row in rows)
            {
                answer.Write((byte)0xD1);
                for (int i = 0; i < types.Length; i++) WriteColumn(answer, types[i], sizes[i], row[i]);
            }
            Done(answer, doneToken, DoneMore | DoneCount, 0xC1, rows.Count);
        }

        // A column is typed from its declared type; an expression, which has none, from its first
        // value.
        private static byte ColumnType(string declared, List<object[]> rows, int column, out byte size)
        {
            declared = declared.ToUpperInvariant();
            size = 8;
            if (declared.Length == 0)
            {
                object first = rows.Find(r => !(r[column] is DBNull))?[column];
                return first is long ? IntN : first is double ? FltN : NVarChar;
            }
            if (declared.Contains("INT"))
            {
                size = declared.Contains("BIGINT") ? (byte)8 : (byte)4;
                return IntN;
            }
            if (declared.Contains("FLOAT") || declared.Contains("REAL")) return FltN;
            if (declared.Contains("DATE")) return DateTimeN;
            // Any other declared type, such as DECIMAL or BIT, is sent as nvarchar text, where SQL
            // Server would send the column's own type.
            return NVarChar;
        }

        private static void WriteColumn(BinaryWriter answer, byte type, byte size, object value)
        {
            if (value is DBNull)
            {
                if (type == NVarChar) answer.Write((ushort)0xFFFF);
                else answer.Write((byte)0);
                return;
            }
            switch (type)
            {
                case IntN:
                    answer.Write(size);
                    if (size == 4) answer.Write(Convert.ToInt32(value, CultureInfo.InvariantCulture));
                    else answer.Write(Convert.ToInt64(value, CultureInfo.InvariantCulture));
                    break;
                case FltN:
                    answer.Write((byte)8);
                    answer.Write(Convert.ToDouble(value, CultureInfo.InvariantCulture));
                    break;
                case DateTimeN:
                    DateTime date = DateTime.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
                    answer.Write((byte)8);
                    answer.Write((int)(date.Date - SqlEpoch).TotalDays);
                    answer.Write((uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3));
                    break;
                default:
                    byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture));
                    answer.Write((ushort)Math.Min(text.Length, 8000));
                    answer.Write(text, 0, Math.Min(text.Length, 8000));
                    break;
            }
        }

        private static void Done(BinaryWriter answer, byte token, ushort status, ushort command, long count)
        {
            answer.Write(token);
            answer.Write(status);
            answer.Write(command);
            answer.Write(count);
        }

        private static void Error(BinaryWriter answer, int number, byte state, byte severity, string message)
        {
            byte[] text = UsVarChar(message, false), server = UsVarChar("localhost", true), procedure = UsVarChar("", true);
            answer.Write((byte)0xAA);
            answer.Write((ushort)(4 + 1 + 1 + text.Length + server.Length + procedure.Length + 4));
            answer.Write(number);
            answer.Write(state);
            answer.Write(severity);
            answer.Write(text);
            answer.Write(server);
            answer.Write(procedure);
            // The line number is always reported as 1 and the server name as localhost, whereas
            // SQL Server reports the line within the batch and its own name.
            answer.Write(1);
        }

        private static void EnvChange(BinaryWriter answer, byte type, byte[] newValue, byte[] oldValue)
        {
            answer.Write((byte)0xE3);
            answer.Write((ushort)(1 + newValue.Length + oldValue.Length));
            answer.Write(type);
            answer.Write(newValue);
            answer.Write(oldValue);
        }

        // A length in characters (one byte, or two for a message) followed by UCS-2 text.
        private static byte[] UsVarChar(string text, bool byteLength)
        {
            byte[] chars = Encoding.Unicode.GetBytes(text);
            var result = new MemoryStream();
            result.WriteByte((byte)text.Length);
            if (!byteLength) result.WriteByte((byte)(text.Length >> 8));
            result.Write(chars, 0, chars.Length);
            return result.ToArray();
        }

        private static void WriteBigEndian(BinaryWriter answer, int value)
        {
            answer.Write((byte)(value >> 8));
            answer.Write((byte)value);
        }
    }
}
