// Stand-in for SQL Server: a small TDS 7.4 server on 127.0.0.1 that answers the SqlClient of Mono
// (System.Data.SqlClient) for the PDF store that PDF.cs uses. It logs in any user without
// encryption and runs RPC calls (sp_executesql with its parameters, and stored procedures) against
// the PdfStore of the database that the login names, one per database. Start: mono SqlServerStandIn.exe PORT
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    public static class TdsServer
    {
        private const int PacketSize = 4096;
        private static readonly Dictionary<string, PdfStore> Stores = new Dictionary<string, PdfStore>(StringComparer.OrdinalIgnoreCase);
        private static readonly Encoding Unicode = Encoding.Unicode;
        // Latin1_General_CI_AS: LCID 1033 with its sort flags, code page 1252.
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        public static void Main(string[] args)
        {
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + args[0]);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        private static void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                try
                {
                    byte type;
                    byte[] message;
                    PdfStore store = null;
                    while ((message = Read(stream, out type)) != null)
                    {
                        switch (type)
                        {
                            case 0x12: Send(stream, PreLogin()); break;
                            case 0x10: Send(stream, Login(message, out store)); break;
                            case 0x03: Send(stream, Rpc(store, message)); break;
                            case 0x06: Send(stream, Done(0xFD, 0x20, 0, 0)); break;
                            default: Send(stream, Error(0xFD, new SqlError(4002, "Unsupported TDS packet type " + type + "."))); break;
                        }
                    }
                }
                catch (IOException) { }
            }
        }

        /// <summary>One whole message, however many packets it takes; null at the end of the stream.</summary>
        private static byte[] Read(Stream stream, out byte type)
        {
            var message = new MemoryStream();
            type = 0;
            while (true)
            {
                byte[] header = ReadExactly(stream, 8);
                if (header == null)
                    return null;
                type = header[0];
                int length = ((header[2] << 8) | header[3]) - 8;
                message.Write(ReadExactly(stream, length), 0, length);
                if ((header[1] & 0x01) != 0)
                    return message.ToArray();
            }
        }

        private static byte[] ReadExactly(Stream stream, int count)
        {
            var buffer = new byte[count];
            for (int read = 0, n; read < count; read += n)
            {
                if ((n = stream.Read(buffer, read, count - read)) == 0)
                    return null;
            }
            return buffer;
        }

        /// <summary>Sends a tabular result in packets of PacketSize bytes.</summary>
        private static void Send(Stream stream, byte[] data)
        {
            int offset = 0;
            byte packetId = 1;
            do
            {
                int length = Math.Min(PacketSize - 8, data.Length - offset);
                bool last = offset + length >= data.Length;
                byte[] header = { 0x04, (byte)(last ? 0x01 : 0x00), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, packetId++, 0 };
                stream.Write(header, 0, 8);
                stream.Write(data, offset, length);
                offset += length;
            } while (offset < data.Length);
            stream.Flush();
        }

        private static byte[] PreLogin()
        {
            // Options: VERSION (6 bytes), ENCRYPTION = not supported, INSTOPT = no instance, MARS = off.
            byte[] data = { 13, 0, 0x0F, 0xA0, 0, 0, 0x02, 0x00, 0x00 };
            var w = new MemoryStream();
            byte[][] options = { new byte[] { 0, 0, 6 }, new byte[] { 1, 6, 1 }, new byte[] { 2, 7, 1 }, new byte[] { 4, 8, 1 } };
            int start = options.Length * 5 + 1;
            foreach (byte[] o in options)
                w.Write(new byte[] { o[0], 0, (byte)(start + o[1]), 0, o[2] }, 0, 5);
            w.WriteByte(0xFF);
            w.Write(data, 0, data.Length);
            return w.ToArray();
        }

        /// <summary>Logs in to the database that LOGIN7 names (ibDatabase and cchDatabase at 68 and 70).</summary>
        private static byte[] Login(byte[] message, out PdfStore store)
        {
            string database = Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2);
            lock (Stores)
            {
                // Any database the login names is created empty on first use, whereas SQL Server
                // refuses a login to a database that does not exist.
                if (!Stores.TryGetValue(database, out store))
                    Stores[database] = store = new PdfStore();
            }
            var w = new Tokens();
            w.EnvChange(1, Unicode.GetBytes(database), true);
            w.EnvChange(7, Collation, false);
            w.EnvChange(4, Unicode.GetBytes(PacketSize.ToString()), true);
            byte[] name = Unicode.GetBytes("SQL Server stand-in");
            w.Byte(0xAD);
            w.UShort(1 + 4 + 1 + name.Length + 4);
            w.Byte(1);
            w.Bytes(0x74, 0x00, 0x00, 0x04);
            w.Byte((byte)(name.Length / 2));
            w.Bytes(name);
            w.Bytes(13, 0, 0x0F, 0xA0);
            w.Bytes(Done(0xFD, 0, 0, 0));
            return w.ToArray();
        }

        /// <summary>sp_executesql (a statement with its parameters) or a stored procedure of the store.</summary>
        private static byte[] Rpc(PdfStore store, byte[] message)
        {
            var r = new BinaryReader(new MemoryStream(message));
            // The ALL_HEADERS block, including its transaction descriptor, is skipped unread, so
            // no request is tied to a transaction, unlike SQL Server.
            r.ReadBytes(r.ReadInt32() - 4);
            ushort nameLength = r.ReadUInt16();
            string procedure = nameLength == 0xFFFF
                ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?")
                : Unicode.GetString(r.ReadBytes(nameLength * 2));
            // The option flags, such as WITH RECOMPILE, are read and ignored.
            r.ReadUInt16();
            var values = new List<KeyValuePair<string, object>>();
            while (r.BaseStream.Position < r.BaseStream.Length)
            {
                string name = Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                // The parameter status flags are ignored, so output parameters are never sent back
                // as RETURNVALUE tokens, unlike SQL Server.
                r.ReadByte();
                values.Add(new KeyValuePair<string, object>(name, Value(r)));
            }
            try
            {
                Result result;
                if (procedure == "sp_executesql")
                    result = store.Execute((string)values[0].Value, values.Skip(2).ToDictionary(v => v.Key, v => v.Value, StringComparer.OrdinalIgnoreCase));
                else
                    result = store.Call(procedure, values.ToDictionary(v => v.Key, v => v.Value, StringComparer.OrdinalIgnoreCase));
                var w = new Tokens();
                w.Bytes(Answer(result));
                // The return status is always 0, whereas SQL Server sends the value the procedure
                // returns.
                w.Byte(0x79);
                w.Int(0);
                w.Bytes(Done(0xFE, 0, 0, 0));
                return w.ToArray();
            }
            catch (SqlError e)
            {
                return Error(0xFE, e);
            }
        }

        /// <summary>A parameter's value after its TYPE_INFO: the character and binary types SqlClient sends.</summary>
        private static object Value(BinaryReader r)
        {
            byte type = r.ReadByte();
            ushort max = r.ReadUInt16();
            switch (type)
            {
                case 0xE7: // NVARCHAR
                case 0xA7: // VARCHAR
                {
                    r.ReadBytes(5);
                    byte[] b = Variable(r, max);
                    return b == null ? null : (type == 0xE7 ? Unicode : Encoding.GetEncoding(1252)).GetString(b);
                }
                case 0xA5: // VARBINARY
                    return Variable(r, max);
                default:
                    throw new IOException("Unsupported parameter type 0x" + type.ToString("X2") + ".");
            }
        }

        /// <summary>A length-prefixed value, or a partly length-prefixed one for the (max) types.</summary>
        private static byte[] Variable(BinaryReader r, ushort max)
        {
            if (max != 0xFFFF)
            {
                ushort length = r.ReadUInt16();
                return length == 0xFFFF ? null : r.ReadBytes(length);
            }
            if (r.ReadUInt64() == ulong.MaxValue)
                return null;
            var value = new MemoryStream();
            for (int chunk; (chunk = r.ReadInt32()) != 0;)
                value.Write(r.ReadBytes(chunk), 0, chunk);
            return value.ToArray();
        }

        /// <summary>The result set, if any, and a DONEINPROC with the row count.</summary>
        private static byte[] Answer(Result result)
        {
            var w = new Tokens();
            if (result.Columns != null)
            {
                w.Byte(0x81);
                w.UShort(result.Columns.Length);
                for (int i = 0; i < result.Columns.Length; i++)
                {
                    w.Int(0);
                    // Every column is flagged nullable, and its type comes only from the .NET type
                    // of the result, not from a declared SQL type as in SQL Server.
                    w.UShort(0x0001);
                    Type t = result.Types[i];
                    if (t == typeof(string)) { w.Byte(0xE7); w.UShort(8000); w.Bytes(Collation); }
                    else if (t == typeof(bool)) { w.Bytes(0x68, 1); }
                    else if (t == typeof(int)) { w.Bytes(0x26, 4); }
                    else { w.Byte(0xA5); w.UShort(0xFFFF); }
                    w.Byte((byte)result.Columns[i].Length);
                    w.Bytes(Unicode.GetBytes(result.Columns[i]));
                }
                foreach (object[] row in result.Rows)
                {
                    w.Byte(0xD1);
                    for (int i = 0; i < row.Length; i++)
                        w.Cell(result.Types[i], row[i]);
                }
            }
            w.Bytes(Done(0xFF, 0x11, result.Columns != null ? 0xC1 : 0xC3, result.Count));
            return w.ToArray();
        }

        private static byte[] Done(byte token, int status, int command, long count)
        {
            var w = new Tokens();
            w.Byte(token);
            w.UShort(status);
            w.UShort(command);
            w.Bytes(BitConverter.GetBytes(count));
            return w.ToArray();
        }

        private static byte[] Error(byte done, SqlError e)
        {
            byte[] text = Unicode.GetBytes(e.Message);
            byte[] server = Unicode.GetBytes("SQLSTANDIN");
            var w = new Tokens();
            w.Byte(0xAA);
            w.UShort(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4);
            w.Int(e.Number);
            // Every error gets state 1 and severity 16, whereas SQL Server reports the state and
            // severity of the actual error.
            w.Bytes(1, 16);
            w.UShort(text.Length / 2);
            w.Bytes(text);
            w.Byte((byte)(server.Length / 2));
            w.Bytes(server);
            w.Byte(0);
            // The reported line number is always 1.
            w.Int(1);
            w.Bytes(Done(done, 0x02, 0, 0));
            return w.ToArray();
        }

        private class Tokens
        {
            private readonly MemoryStream data = new MemoryStream();

            public void Byte(byte b) { data.WriteByte(b); }
            public void Bytes(params byte[] b) { data.Write(b, 0, b.Length); }
            public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
            public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
            public byte[] ToArray() { return data.ToArray(); }

            /// <summary>ENVCHANGE with a new value and an empty old one; text values are counted in characters.</summary>
            public void EnvChange(byte type, byte[] value, bool text)
            {
                Byte(0xE3);
                UShort(1 + 1 + value.Length + 1);
                Byte(type);
                Byte((byte)(text ? value.Length / 2 : value.Length));
                Bytes(value);
                Byte(0);
            }

            public void Cell(Type type, object value)
            {
                if (type == typeof(string))
                {
                    if (value == null) { UShort(0xFFFF); return; }
                    byte[] b = Unicode.GetBytes((string)value);
                    UShort(b.Length);
                    Bytes(b);
                }
                else if (type == typeof(bool))
                {
                    if (value == null) Byte(0); else Bytes(1, (byte)((bool)value ? 1 : 0));
                }
                else if (type == typeof(int))
                {
                    if (value == null) Byte(0); else { Byte(4); Int((int)value); }
                }
                else
                {
                    if (value == null) { Bytes(BitConverter.GetBytes(ulong.MaxValue)); return; }
                    var b = (byte[])value;
                    Bytes(BitConverter.GetBytes((ulong)b.Length));
                    if (b.Length > 0) { Int(b.Length); Bytes(b); }
                    Int(0);
                }
            }
        }
    }
}
