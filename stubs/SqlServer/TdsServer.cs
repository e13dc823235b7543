// Stands in for Microsoft SQL Server, which can't be had here: a small TDS 7.4 server on 127.0.0.1 that
// System.Data.SqlClient (Mono's) talks to as to SQL Server. Each statement goes on to the PostgreSQL server
// named by PGHOST/PGPORT/PGUSER; SQL Server database "X" is PostgreSQL database lower("X").
// Only what the project's SqlClient code uses: named instances (SQL Server Browser), pre-login (no TLS), SQL and integrated (SSPI) logins,
// SQL batches, sp_executesql with parameters, stored procedures, transactions, result sets, row counts and errors.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Npgsql;

namespace SqlServer {
    static class Program {
        static void Main(string[] args) {
            int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
            // Also on this machine's own name, by which a named instance ("<machine>\KASSE") is reached.
            var listener = new TcpListener(IPAddress.Any, port);
            listener.Start();
            new Thread(() => Browser(port)) { IsBackground = true }.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true) {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }

        /// <summary>
        /// SQL Server Browser (UDP 1434): answers an instance lookup (CLNT_UCAST_INST) with this server's TCP port,
        /// so that any instance name on this machine is this server. Where another stand-in holds the port, it answers.
        /// </summary>
        static void Browser(int port) {
            UdpClient udp;
            try { udp = new UdpClient(1434); } catch (SocketException) { return; }
            while (true) {
                var from = new IPEndPoint(IPAddress.Any, 0);
                byte[] q = udp.Receive(ref from);
                if (q.Length < 2 || q[0] != 4) continue;
                byte[] text = Encoding.ASCII.GetBytes("ServerName;" + Environment.MachineName + ";InstanceName;"
                    + Encoding.ASCII.GetString(q, 1, q.Length - 1).TrimEnd('\0') + ";IsClustered;No;Version;16.0.1000.6;tcp;" + port + ";;");
                var r = new byte[3 + text.Length];
                r[0] = 5; r[1] = (byte)text.Length; r[2] = (byte)(text.Length >> 8);
                text.CopyTo(r, 3);
                udp.Send(r, r.Length, from);
            }
        }
    }

    /// <summary>One client connection: reads TDS messages, answers them, and keeps one PostgreSQL connection.</summary>
    partial class Session {
        const byte Reply = 4;
        readonly TcpClient client;
        readonly NetworkStream net;
        readonly MemoryStream buf = new MemoryStream();
        readonly BinaryWriter w;
        int packetSize = 4096;
        NpgsqlConnection pg;
        NpgsqlTransaction tx;
        long txId;

        public Session(TcpClient c) {
            client = c;
            net = c.GetStream();
            w = new BinaryWriter(buf, Encoding.Unicode);
        }

        public void Run() {
            try {
                byte type, status;
                byte[] msg;
                while ((msg = ReadMessage(out type, out status)) != null) {
                    try {
                        if ((status & 0x08) != 0 && tx != null) { tx.Rollback(); tx = null; }   // pooled connection reset
                        switch (type) {
                            case 0x12: PreLogin(); break;
                            case 0x10: if (!Login(msg)) return; break;
                            case 0x01: Execute(Encoding.Unicode.GetString(msg, AllHeaders(msg), msg.Length - AllHeaders(msg)), null); break;
                            case 0x03: Rpc(msg); break;
                            case 0x0E: Transaction(msg); break;
                            case 0x06: Done(0x20, 0, 0); break;
                            default: throw new NotSupportedException("request type " + type);
                        }
                    } catch (Exception e) when (!(e is IOException)) {
                        buf.SetLength(0);
                        Error(50000, 16, e.Message);
                        Done(0x02, 0, 0);
                    }
                    Flush();
                }
            } catch (Exception e) {   // the client went away, or its bytes made no sense
                if (!(e is IOException)) Console.Error.WriteLine(e);
            } finally {
                if (pg != null) pg.Dispose();
                client.Close();
            }
        }

        /// <summary>Reads packets up to the one marked end-of-message; null when the client has gone.</summary>
        byte[] ReadMessage(out byte type, out byte status) {
            var msg = new MemoryStream();
            var head = new byte[8];
            type = status = 0;
            do {
                if (!ReadFull(head, 8)) return null;
                type = head[0];
                status = (byte)(status | head[1]);
                var body = new byte[((head[2] << 8) | head[3]) - 8];
                if (!ReadFull(body, body.Length)) return null;
                msg.Write(body, 0, body.Length);
            } while ((head[1] & 1) == 0);
            return msg.ToArray();
        }

        bool ReadFull(byte[] b, int n) {
            for (int got = 0, r; got < n; got += r)
                if ((r = net.Read(b, got, n - got)) <= 0) return false;
            return true;
        }

        /// <summary>Sends what was written as reply packets of at most the agreed size.</summary>
        void Flush() {
            byte[] data = buf.ToArray();
            buf.SetLength(0);
            int pos = 0;
            byte id = 1;
            do {
                int n = Math.Min(packetSize - 8, data.Length - pos);
                bool last = pos + n == data.Length;
                net.Write(new byte[] { Reply, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 }, 0, 8);
                net.Write(data, pos, n);
                pos += n;
            } while (pos < data.Length);
        }

        static int AllHeaders(byte[] msg) { return BitConverter.ToInt32(msg, 0); }

        void PreLogin() {
            // VERSION, ENCRYPTION = not supported (the login goes unencrypted), INSTOPT, THREADID, MARS = off
            byte[][] values = { new byte[] { 16, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            int offset = values.Length * 5 + 1;
            var data = new MemoryStream();
            for (int i = 0; i < values.Length; i++) {
                w.Write((byte)i); WriteBE(offset); WriteBE(values[i].Length);
                data.Write(values[i], 0, values[i].Length);
                offset += values[i].Length;
            }
            w.Write((byte)0xFF);
            w.Write(data.ToArray());
        }

        void WriteBE(int v) { w.Write((byte)(v >> 8)); w.Write((byte)v); }

        /// <summary>
        /// LOGIN7. Any SQL login is taken (PostgreSQL itself runs with PGUSER); an integrated (SSPI) login
        /// carries the client's NTLM negotiate token, which is taken as it is, so no challenge round follows.
        /// </summary>
        bool Login(byte[] msg) {
            Func<int, string> field = at => Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2);
            packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(msg, 8)));
            string database = field(68);
            var cs = new NpgsqlConnectionStringBuilder {
                Host = Env("PGHOST", "127.0.0.1"), Port = int.Parse(Env("PGPORT", "5432")), Username = Env("PGUSER", "postgres"),
                Database = database == "" ? "postgres" : database.ToLowerInvariant()
            };
            try {
                pg = new NpgsqlConnection(cs.ToString());
                pg.Open();
            } catch (Exception e) {
                Error(4060, 11, "Cannot open database \"" + database + "\" requested by the login. The login failed. " + e.Message);
                Done(0x02, 0, 0);
                Flush();
                return false;
            }
            EnvChange(1, database, "master");
            Token(0xE3, () => { w.Write((byte)7); w.Write((byte)5); w.Write(Collation); w.Write((byte)0); });
            Token(0xAD, () => {
                w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 });
                BVarChar("Microsoft SQL Server"); w.Write(new byte[] { 16, 0, 0x07, 0xD0 });
            });
            EnvChange(4, packetSize.ToString(), "4096");
            Done(0, 0, 0);
            return true;
        }

        static string Env(string name, string fallback) {
            string v = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(v) ? fallback : v;
        }

        /// <summary>Transaction manager request: begin, commit or rollback (SqlConnection.BeginTransaction and its SqlTransaction).</summary>
        void Transaction(byte[] msg) {
            int kind = BitConverter.ToUInt16(msg, AllHeaders(msg));
            byte[] id = BitConverter.GetBytes(txId);
            if (kind == 5) {
                tx = pg.BeginTransaction();
                id = BitConverter.GetBytes(++txId);
                Token(0xE3, () => { w.Write((byte)8); w.Write((byte)8); w.Write(id); w.Write((byte)0); });
            } else if (kind == 7 || kind == 8) {
                if (tx != null) { if (kind == 7) tx.Commit(); else tx.Rollback(); }
                tx = null;
                Token(0xE3, () => { w.Write((byte)(kind == 7 ? 9 : 10)); w.Write((byte)0); w.Write((byte)8); w.Write(id); });
            }
            Done(0, 0, 0);
        }

        // SQL_Latin1_General_CP1_CI_AS: code page 1252 for the char and varchar parameters the client sends.
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);

        /// <summary>Writes a token whose body is preceded by its length (USHORT).</summary>
        void Token(byte token, Action body) {
            w.Write(token);
            long at = buf.Position;
            w.Write((ushort)0);
            body();
            long end = buf.Position;
            buf.Position = at;
            w.Write((ushort)(end - at - 2));
            buf.Position = end;
        }

        void BVarChar(string s) { w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

        void EnvChange(byte type, string now, string before) {
            Token(0xE3, () => { w.Write(type); BVarChar(now); BVarChar(before); });
        }

        void Error(int number, byte severity, string text) {
            Token(0xAA, () => {
                w.Write(number); w.Write((byte)1); w.Write(severity);
                w.Write((ushort)text.Length); w.Write(Encoding.Unicode.GetBytes(text));
                BVarChar("127.0.0.1"); BVarChar(""); w.Write(1);
            });
        }

        /// <summary>DONE: status 0x01 more, 0x02 error, 0x10 count valid, 0x20 attention acknowledged.</summary>
        void Done(ushort status, ushort command, long rows) {
            w.Write((byte)0xFD); w.Write(status); w.Write(command); w.Write(rows);
        }
    }
}
