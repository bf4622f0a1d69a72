/*
 * Gives SqlClient a server on a loopback port so that a test can seed rows and then check what
 * data-access code reads and writes. The constructor starts listening and starts a background
 * thread that accepts one client at a time. For each connection, packets are joined into messages.
 * Pre-login and login get fixed answers. Each RPC is parsed into its statement and parameter
 * values and run against the in-memory rows, and the answer is built as a token stream by
 * TokenWriter. Row hands the test the same dictionary that statements read and change.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// A test's SQL Server on loopback: it speaks as much of the TDS protocol as SqlClient needs to
    /// log in (no encryption) and run parameterized statements, and keeps rows in memory by table
    /// and key. It runs two kinds of statement, "UPDATE table SET column = @p, ... WHERE key = @p"
    /// and "SELECT column, ... FROM table WHERE key = @p", and answers every other with an error
    /// that names it.
    /// </summary>
    public sealed class LoopbackSqlServer
    {
        /// <summary>
        /// Sent both in the login answer and in every text column's metadata, so the session and
        /// the columns carry the same collation.
        /// </summary>
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        /// <summary>
        /// Port 0 lets the system pick a free port; ConnectionString reads the chosen one back from
        /// LocalEndpoint.
        /// </summary>
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        /// <summary>
        /// Keyed by "table|key" with case ignored, e.g. "templates_tbl|5"; each row's columns are
        /// also case-insensitive.
        /// </summary>
        private readonly Dictionary<string, Dictionary<string, object>> rows = new Dictionary<string, Dictionary<string, object>>(StringComparer.OrdinalIgnoreCase);

        public LoopbackSqlServer()
        {
            // Started before the thread and before any ConnectionString read, since an unstarted
            // listener cannot accept and reports no bound port.
            listener.Start();
            // A background thread, so its endless accept loop does not keep the test process
            // alive.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string ConnectionString
        {
            // Pooling is off, so closing a connection closes its socket, and the
            // one-client-at-a-time loop in Serve can move on to the next connection.
            get { return "Data Source=127.0.0.1," + ((IPEndPoint)listener.LocalEndpoint).Port + ";User ID=test;Password=test;Pooling=false;Connect Timeout=5"; }
        }

        /// <summary>The row of the table whose key column holds the key, made when there is none.</summary>
        public Dictionary<string, object> Row(string table, string keyColumn, object key)
        {
            // Convert.ToString makes a long 5 and an int 5 the same key "5", so a row seeded with
            // 5L is found by a parameter that SqlClient sends as a four-byte int.
            string name = table + "|" + Convert.ToString(key);
            Dictionary<string, object> row;
            if (!rows.TryGetValue(name, out row))
            {
                // A new row holds only its key column, and later UPDATEs add the rest. The
                // dictionary is returned by reference, so a test's writes land in the stored row.
                rows[name] = row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase) { { keyColumn, key } };
            }
            return row;
        }

        private void Serve()
        {
            // Clients are served one after another, so a second connection waits until the first
            // one closes.
            while (true)
            {
                using (TcpClient client = listener.AcceptTcpClient())
                using (NetworkStream stream = client.GetStream())
                {
                    // An IOException, for example when the client drops the socket, just ends this
                    // connection, and the loop goes back to accepting.
                    try
                    {
                        byte type;
                        byte[] message;
                        // ReadMessage returns null once the client closes, and each complete
                        // message gets exactly one response packet.
                        while ((message = ReadMessage(stream, out type)) != null)
                        {
                            // The request type picks the answer; a message of any other type gets
                            // an error naming its type byte, and the connection stays open.
                            Write(stream, type == 0x12 ? PreLogin() : type == 0x10 ? LoginAck() : type == 0x03 ? Rpc(message) : Error("unsupported message " + type));
                        }
                    }
                    catch (IOException)
                    {
                    }
                    catch (NotSupportedException ex)
                    {
                        // An unsupported parameter type from ReadValue is answered with an error
                        // carrying its message, and the using blocks then close the connection.
                        Write(stream, Error(ex.Message));
                    }
                }
            }
        }

        private static byte[] ReadMessage(Stream stream, out byte type)
        {
            var message = new MemoryStream();
            type = 0;
            byte[] header = new byte[8];
            // Packets are appended until one has the end-of-message bit set in its status byte, so
            // a message split over several packets arrives whole; the type kept is that of the
            // last packet.
            do
            {
                if (!ReadFully(stream, header, 8))
                {
                    // The connection closed before a full header arrived, which ends the reading
                    // loop in Serve.
                    return null;
                }
                type = header[0];
                // The length is big-endian in bytes 2 and 3 and counts the 8-byte header: a header
                // holding 0x00 0x40 gives 64, so 56 body bytes.
                byte[] body = new byte[((header[2] << 8) | header[3]) - 8];
                ReadFully(stream, body, body.Length);
                message.Write(body, 0, body.Length);
            }
            while ((header[1] & 0x01) == 0);
            return message.ToArray();
        }

        private static bool ReadFully(Stream stream, byte[] buffer, int count)
        {
            // Stream.Read may return fewer bytes than were asked for, so it loops; a read of 0
            // means the peer closed.
            for (int read = 0, got; read < count; read += got)
            {
                if ((got = stream.Read(buffer, read, count - read)) == 0)
                {
                    return false;
                }
            }
            return true;
        }

        private static void Write(Stream stream, byte[] tokens)
        {
            // The whole response goes in one packet, so its length, header included, must fit the
            // two length bytes. Status 1 marks the packet as last, the packet number sits at index
            // 6, and the other header bytes stay zero.
            byte[] packet = new byte[tokens.Length + 8];
            packet[0] = 0x04;
            packet[1] = 0x01;
            packet[2] = (byte)(packet.Length >> 8);
            packet[3] = (byte)packet.Length;
            packet[6] = 1;
            tokens.CopyTo(packet, 8);
            stream.Write(packet, 0, packet.Length);
        }

        /// <summary>Version 15.0, no encryption, the default instance, no MARS.</summary>
        private static byte[] PreLogin()
        {
            // A fixed answer: nothing in the client's pre-login message is read.
            return new byte[] { 0x00, 0, 21, 0, 6, 0x01, 0, 27, 0, 1, 0x02, 0, 28, 0, 1, 0x04, 0, 29, 0, 1, 0xFF, 15, 0, 0, 0, 0, 0, 0x02, 0x00, 0x00 };
        }

        private static byte[] LoginAck()
        {
            // The login message is never parsed, so any user name and password are accepted, and
            // the answer is always the same two tokens and a done.
            var tokens = new TokenWriter();
            tokens.Token(0xE3, body => { body.Byte(7); body.Byte(5); body.Bytes(Collation); body.Byte(0); });
            tokens.Token(0xAD, body => { body.Byte(1); body.Bytes(new byte[] { 0x74, 0, 0, 4 }); body.Name("loopback"); body.Bytes(new byte[] { 15, 0, 0, 0 }); });
            tokens.Done(0, 0);
            return tokens.ToArray();
        }

        /// <summary>An sp_executesql call: the statement, the declarations and the values.</summary>
        private byte[] Rpc(byte[] message)
        {
            // The reader is set to UTF-16, so ReadChars reads parameter names in the encoding the
            // client sends them.
            var reader = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
            // The first int is the total length of the leading headers, counting its own four
            // bytes, so only the rest are skipped.
            reader.ReadBytes(reader.ReadInt32() - 4);
            // Any procedure reference other than the two values checked here is refused with the
            // error below.
            if (reader.ReadUInt16() != 0xFFFF || reader.ReadUInt16() != 10)
            {
                return Error("only sp_executesql is served");
            }
            // Skips the two bytes after the procedure reference.
            reader.ReadUInt16();
            var values = new List<KeyValuePair<string, object>>();
            while (reader.BaseStream.Position < reader.BaseStream.Length)
            {
                // Each parameter is a one-byte character count, its name, a skipped status byte
                // and then its value; names are later matched case-insensitively against the
                // statement's @names.
                string name = new string(reader.ReadChars(reader.ReadByte()));
                reader.ReadByte();
                values.Add(new KeyValuePair<string, object>(name, ReadValue(reader)));
            }
            lock (rows)
            {
                // The first value is the statement text and the second the declarations; Skip(2)
                // leaves only the named values, e.g. "UPDATE templates_tbl SET template_name = @p1
                // WHERE template_id = @p0" with @p0 = 5 and @p1 = "Landing".
                return Execute((string)values[0].Value, values.Skip(2).ToDictionary(v => v.Key, v => v.Value, StringComparer.OrdinalIgnoreCase));
            }
        }

        private static object ReadValue(BinaryReader reader)
        {
            byte type = reader.ReadByte();
            if (type == 0xE7)
            {
                // A maximum length of 0xFFFF marks the chunked (plp) form; any other value is
                // followed by a plain two-byte length.
                bool plp = reader.ReadUInt16() == 0xFFFF;
                // Skips the five bytes that follow the maximum length.
                reader.ReadBytes(5);
                if (!plp)
                {
                    ushort length = reader.ReadUInt16();
                    // A length given in bytes, with 0xFFFF meaning null: "Wide" arrives as 8
                    // bytes.
                    return length == 0xFFFF ? null : Encoding.Unicode.GetString(reader.ReadBytes(length));
                }
                // An all-ones total length means null; otherwise the text follows in chunks.
                if (reader.ReadUInt64() == ulong.MaxValue)
                {
                    return null;
                }
                var text = new MemoryStream();
                // Each chunk is prefixed with its four-byte length, and a zero-length chunk ends
                // the value.
                for (uint chunk; (chunk = reader.ReadUInt32()) != 0;)
                {
                    text.Write(reader.ReadBytes((int)chunk), 0, (int)chunk);
                }
                return Encoding.Unicode.GetString(text.ToArray());
            }
            if (type == 0x26 || type == 0x68)
            {
                // Skips the declared maximum width; the byte after it is the width actually sent.
                reader.ReadByte();
                byte length = reader.ReadByte();
                switch (length)
                {
                    case 0: return null;
                    // A one-byte value is a boolean for type 0x68 and a byte otherwise.
                    case 1: return type == 0x68 ? (object)(reader.ReadByte() != 0) : reader.ReadByte();
                    case 2: return reader.ReadInt16();
                    case 4: return reader.ReadInt32();
                    // Any other width is read as eight bytes, so a long key such as 5L comes back
                    // as an Int64.
                    default: return reader.ReadInt64();
                }
            }
            // Any other parameter type ends here, and Serve turns the exception into an error
            // response.
            throw new NotSupportedException("parameter type " + type);
        }

        private byte[] Execute(string sql, Dictionary<string, object> values)
        {
            // Both patterns are anchored, so the whole statement must match; extra clauses or a
            // trailing semicolon fall through to the error at the end.
            Match update = Regex.Match(sql, @"^\s*UPDATE\s+(\w+)\s+SET\s+(.+?)\s+WHERE\s+(\w+)\s*=\s*(@\w+)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            Match select = Regex.Match(sql, @"^\s*SELECT\s+(.+?)\s+FROM\s+(\w+)\s+WHERE\s+(\w+)\s*=\s*(@\w+)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            var tokens = new TokenWriter();
            if (update.Success)
            {
                Dictionary<string, object> row;
                // The row is picked by table name and the WHERE parameter's value only; the WHERE
                // column name (group 3) is not compared.
                bool found = rows.TryGetValue(update.Groups[1].Value + "|" + Convert.ToString(values[update.Groups[4].Value]), out row);
                if (found)
                {
                    // Each "column = @param" pair in the SET list is applied in turn, and a column
                    // the row does not hold yet is added.
                    foreach (Match set in Regex.Matches(update.Groups[2].Value, @"(\w+)\s*=\s*(@\w+)"))
                    {
                        row[set.Groups[1].Value] = values[set.Groups[2].Value];
                    }
                }
                // The count is 1 when the row exists and 0 otherwise, and the client reads it as
                // the number of rows affected.
                tokens.Done(0xC5, found ? 1 : 0);
                return tokens.ToArray();
            }
            if (select.Success)
            {
                // Columns are split on commas and trimmed, so "a, b" gives ["a", "b"]; each name
                // is taken as written.
                string[] columns = select.Groups[1].Value.Split(',').Select(c => c.Trim()).ToArray();
                Dictionary<string, object> row;
                bool found = rows.TryGetValue(select.Groups[2].Value + "|" + Convert.ToString(values[select.Groups[4].Value]), out row);
                // A missing row or a missing column reads as null.
                object[] read = columns.Select(c => found && row.ContainsKey(c) ? row[c] : null).ToArray();
                // Metadata is sent even when no row matched; the types follow the values read, so
                // with no row every column is declared as text.
                tokens.Columns(columns, read);
                if (found)
                {
                    tokens.Row(read);
                }
                tokens.Done(0xC1, found ? 1 : 0);
                return tokens.ToArray();
            }
            // Any statement that fits neither pattern gets an error that quotes the statement.
            return Error("unsupported statement: " + sql);
        }

        private static byte[] Error(string text)
        {
            var tokens = new TokenWriter();
            tokens.Token(0xAA, body =>
            {
                body.Bytes(BitConverter.GetBytes(50000));
                body.Byte(1);
                body.Byte(16);
                // The message length counts UTF-16 characters, not bytes, unlike the two-byte byte
                // lengths Row writes for text.
                body.Bytes(BitConverter.GetBytes((ushort)text.Length));
                body.Bytes(Encoding.Unicode.GetBytes(text));
                body.Name("loopback");
                body.Name(string.Empty);
                body.Bytes(BitConverter.GetBytes(1));
            });
            // Closes the error response with a done token whose status differs from the default.
            tokens.Done(0, 0, 0x02);
            return tokens.ToArray();
        }

        /// <summary>Writes the tokens of a response.</summary>
        private sealed class TokenWriter
        {
            private readonly MemoryStream stream = new MemoryStream();

            public void Byte(byte value) { stream.WriteByte(value); }

            public void Bytes(byte[] value) { stream.Write(value, 0, value.Length); }

            public void Name(string value)
            {
                // One byte counts the characters, so a name must be 255 characters or fewer; the
                // UTF-16 bytes follow.
                Byte((byte)value.Length);
                Bytes(Encoding.Unicode.GetBytes(value));
            }

            /// <summary>A token with its length before its body.</summary>
            public void Token(byte token, Action<TokenWriter> write)
            {
                // The body is built in a separate writer first, so its length can be written
                // before it.
                var body = new TokenWriter();
                write(body);
                byte[] bytes = body.ToArray();
                Byte(token);
                Bytes(BitConverter.GetBytes((ushort)bytes.Length));
                Bytes(bytes);
            }

            /// <summary>The columns' metadata: whole numbers as bigint, everything else as nvarchar.</summary>
            public void Columns(string[] names, object[] values)
            {
                Byte(0x81);
                Bytes(BitConverter.GetBytes((ushort)names.Length));
                for (int i = 0; i < names.Length; i++)
                {
                    // Six fixed bytes come before each column's type.
                    Bytes(new byte[] { 0, 0, 0, 0, 0x01, 0x00 });
                    // A number is declared as an eight-byte integer, which matches the eight bytes
                    // Row writes; anything else, null included, is declared as Unicode text with
                    // Collation.
                    if (IsNumber(values[i]))
                    {
                        Bytes(new byte[] { 0x26, 8 });
                    }
                    else
                    {
                        Bytes(new byte[] { 0xE7, 0x40, 0x1F });
                        Bytes(Collation);
                    }
                    Name(names[i]);
                }
            }

            /// <summary>
            /// Each value is written in the form Columns declared for it: numbers as a length byte
            /// 8 and an Int64, null as two 0xFF bytes, and text as a two-byte byte count followed
            /// by UTF-16, e.g. "Wide" as 8 then 8 bytes.
            /// </summary>
            public void Row(object[] values)
            {
                Byte(0xD1);
                foreach (object value in values)
                {
                    if (IsNumber(value))
                    {
                        Byte(8);
                        Bytes(BitConverter.GetBytes(Convert.ToInt64(value)));
                    }
                    else if (value == null)
                    {
                        Bytes(new byte[] { 0xFF, 0xFF });
                    }
                    else
                    {
                        byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(value));
                        Bytes(BitConverter.GetBytes((ushort)text.Length));
                        Bytes(text);
                    }
                }
            }

            /// <summary>
            /// Writes the done token: status, command, then the count as eight bytes.
            /// </summary>
            public void Done(ushort command, long count, ushort status = 0x10)
            {
                Byte(0xFD);
                Bytes(BitConverter.GetBytes(status));
                Bytes(BitConverter.GetBytes(command));
                Bytes(BitConverter.GetBytes(count));
            }

            public byte[] ToArray() { return stream.ToArray(); }

            private static bool IsNumber(object value)
            {
                // Booleans, decimals and other types are not counted as numbers, so Row writes
                // them as text, e.g. true as "True".
                return value is long || value is int || value is short || value is byte;
            }
        }
    }
}
