// Stand-in for the SQL Server behind CadenaEdix (no SQL Server can be had here). It speaks the
// part of TDS that SqlClient needs for plain queries on 127.0.0.1: PRELOGIN without encryption,
// LOGIN7 (any login is accepted) and SQL batches, each run on a SQLite file. Every column comes
// back as NVARCHAR. Usage: mono TdsServer.exe PORT SQLITE_FILE
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace TdsServer
{
    public class Servidor
    {
        const byte Reply = 0x04, PreLogin = 0x12, Login7 = 0x10, SqlBatch = 0x01;
        readonly TcpListener listener;
        readonly string database;

        public Servidor(int port, string database)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            this.database = database;
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public static void Main(string[] args)
        {
            var servidor = new Servidor(int.Parse(args[0]), args[1]);
            servidor.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," + servidor.Port + " over " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        TcpClient client = listener.AcceptTcpClient();
                        new Thread(() => Serve(client)) { IsBackground = true }.Start();
                    }
                }
                catch (SocketException) { }  // stopped
            }) { IsBackground = true }.Start();
        }

        public void Stop() => listener.Stop();

        void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                try
                {
                    while (true)
                    {
                        byte[] message = ReadMessage(stream, out byte type);
                        if (message == null) return;
                        // Only these three message types are answered; any other, such as the RPC
                        // request SqlClient sends for a command with parameters, is read and
                        // dropped without a reply, unlike SQL Server.
                        if (type == PreLogin) Send(stream, PreLoginReply());
                        else if (type == Login7) Send(stream, LoginReply());
                        else if (type == SqlBatch)
                        {
                            int headers = BitConverter.ToInt32(message, 0);
                            Send(stream, Run(Encoding.Unicode.GetString(message, headers, message.Length - headers)));
                        }
                    }
                }
                catch (IOException) { }  // the client went away
            }
        }

        // A message is one or more packets: an 8-byte header (type, status, big-endian length, ...)
        // and its data; status bit 0x01 marks the last packet.
        static byte[] ReadMessage(Stream stream, out byte type)
        {
            var message = new MemoryStream();
            byte[] header = new byte[8];
            type = 0;
            while (true)
            {
                if (!ReadExactly(stream, header)) return null;
                type = header[0];
                byte[] data = new byte[(header[2] << 8 | header[3]) - 8];
                if (!ReadExactly(stream, data)) return null;
                message.Write(data, 0, data.Length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        static bool ReadExactly(Stream stream, byte[] buffer)
        {
            for (int read = 0, n; read < buffer.Length; read += n)
                if ((n = stream.Read(buffer, read, buffer.Length - read)) == 0) return false;
            return true;
        }

        static void Send(Stream stream, byte[] message)
        {
            const int size = 4096 - 8;
            for (int offset = 0, packet = 1; offset < message.Length || offset == 0; offset += size, packet++)
            {
                int length = Math.Min(size, message.Length - offset);
                bool last = offset + length >= message.Length;
                stream.Write(new byte[] { Reply, (byte)(last ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, (byte)packet, 0 }, 0, 8);
                stream.Write(message, offset, length);
                if (last) break;
            }
            stream.Flush();
        }

        // VERSION and ENCRYPTION = 0x02 (not supported), so no TLS follows.
        static byte[] PreLoginReply() => new byte[] {
            0x00, 0, 11, 0, 6,
            0x01, 0, 17, 0, 1,
            0xFF,
            16, 0, 0, 0, 0, 0,
            0x02 };

        /// <summary>
        /// Only a LOGINACK and a DONE come back, whereas SQL Server also sends ENVCHANGE tokens for
        /// the database, language, packet size and collation.
        /// </summary>
        static byte[] LoginReply()
        {
            var token = new Writer();
            token.Byte(1);
            token.Bytes(0x74, 0x00, 0x00, 0x04);
            token.BVarChar("TdsServer");
            token.Bytes(16, 0, 0, 0);
            var reply = new Writer();
            reply.Byte(0xAD);
            reply.UShort(token.Length);
            reply.Bytes(token.ToArray());
            reply.Done(0, 0);
            return reply.ToArray();
        }

        /// <summary>
        /// Each batch opens its own SQLite connection and closes it when done, so nothing from one
        /// batch carries over to the next. On SQL Server, by contrast, temporary tables, SET
        /// options and open transactions last as long as the connection.
        /// </summary>
        byte[] Run(string sql)
        {
            var reply = new Writer();
            try
            {
                using (var connection = new SqliteConnection("Data Source=" + database + ";Pooling=False"))
                using (SqliteCommand command = connection.CreateCommand())
                {
                    connection.Open();
                    command.CommandText = sql;
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        if (reader.FieldCount == 0)
                        {
                            reply.Done(0x10, reader.RecordsAffected);
                            return reply.ToArray();
                        }
                        reply.Byte(0x81);
                        reply.UShort(reader.FieldCount);
                        for (int i = 0; i < reader.FieldCount; i++)
                        {
                            reply.Bytes(0, 0, 0, 0, 0x01, 0x00, 0xE7, 0x40, 0x1F, 0x09, 0x04, 0xD0, 0x00, 0x34);
                            reply.BVarChar(reader.GetName(i));
                        }
                        long rows = 0;
                        for (; reader.Read(); rows++)
                        {
                            reply.Byte(0xD1);
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                if (reader.IsDBNull(i)) { reply.UShort(0xFFFF); continue; }
                                byte[] value = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture));
                                reply.UShort(value.Length);
                                reply.Bytes(value);
                            }
                        }
                        reply.Done(0x10, rows);
                    }
                }
            }
            catch (SqliteException ex)
            {
                reply = new Writer();
                reply.Error(ex.Message);
                reply.Done(0x02, 0);
            }
            return reply.ToArray();
        }

        class Writer
        {
            readonly List<byte> bytes = new List<byte>();

            public int Length => bytes.Count;

            public byte[] ToArray() => bytes.ToArray();

            public void Byte(byte value) => bytes.Add(value);

            public void Bytes(params byte[] values) => bytes.AddRange(values);

            public void UShort(int value) => Bytes((byte)value, (byte)(value >> 8));

            public void BVarChar(string text)
            {
                Byte((byte)text.Length);
                Bytes(Encoding.Unicode.GetBytes(text));
            }

            // DONE: status, current command, 8-byte row count.
            public void Done(int status, long rows)
            {
                Byte(0xFD);
                UShort(status);
                UShort(0xC1);
                Bytes(BitConverter.GetBytes(rows));
            }

            // ERROR: number 50000, state 1, class 16, the message, server and procedure names, line.
            public void Error(string message)
            {
                var token = new Writer();
                token.Bytes(BitConverter.GetBytes(50000));
                token.Bytes(1, 16);
                token.UShort(message.Length);
                token.Bytes(Encoding.Unicode.GetBytes(message));
                token.BVarChar("TdsServer");
                token.BVarChar("");
                token.Bytes(BitConverter.GetBytes(1));
                Byte(0xAA);
                UShort(token.Length);
                Bytes(token.ToArray());
            }
        }
    }
}
