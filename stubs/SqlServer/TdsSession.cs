// Part of the SQL Server stand-in: one client connection. It answers pre-login and login, runs SQL
// batches, sp_executesql calls (parameterized commands) and transaction manager requests (begin,
// commit, rollback) on its own PostgreSQL connection, and sends the results back as SQL Server would.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStandIn
{
    sealed class TdsSession
    {
        readonly TcpClient client;
        readonly NetworkStream net;
        readonly TdsWriter w;
        NpgsqlConnection pg;
        NpgsqlTransaction tx;
        long txId;
        Dictionary<string, string> schemaNames = new Dictionary<string, string>();

        public TdsSession(TcpClient client)
        {
            this.client = client;
            net = client.GetStream();
            w = new TdsWriter(net);
        }

        public void Run()
        {
            try
            {
                byte type, status;
                byte[] data;
                while (ReadMessage(out type, out status, out data))
                {
                    if ((status & 0x08) != 0 && tx != null) EndTransaction(false);
                    switch (type)
                    {
                        case 0x12: PreLogin(); break;
                        case 0x10: if (!Login(data)) return; break;
                        case 0x01: Batch(data); break;
                        case 0x03: Rpc(data); break;
                        case 0x0E: TransactionRequest(data); break;
                        case 0x06: w.Done(0xFD, 0x20, 0, 0); w.Send(); break;
                    }
                }
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine("session ended: " + e); }
            finally
            {
                tx?.Dispose();
                pg?.Dispose();
                client.Close();
            }
        }

        bool ReadMessage(out byte type, out byte status, out byte[] data)
        {
            var body = new MemoryStream();
            type = status = 0;
            byte[] header = new byte[8];
            bool first = true;
            while (true)
            {
                if (!ReadFully(header, 8)) { data = null; return false; }
                if (first) { type = header[0]; status = header[1]; first = false; }
                int len = (header[2] << 8 | header[3]) - 8;
                byte[] part = new byte[len];
                if (!ReadFully(part, len)) { data = null; return false; }
                body.Write(part, 0, len);
                if ((header[1] & 0x01) != 0) break;
            }
            data = body.ToArray();
            return true;
        }

        bool ReadFully(byte[] b, int n)
        {
            for (int got = 0; got < n;)
            {
                int r = net.Read(b, got, n - got);
                if (r <= 0) return false;
                got += r;
            }
            return true;
        }

        void PreLogin()
        {
            // VERSION 16.0.2000, ENCRYPTION not supported, no instance, no MARS.
            w.Bytes(new byte[] {
                0x00, 0, 21, 0, 6,  0x01, 0, 27, 0, 1,  0x02, 0, 28, 0, 1,  0x04, 0, 29, 0, 1,  0xFF,
                16, 0, 0x07, 0xD0, 0, 0,  0x02,  0x00,  0x00 });
            w.Send();
        }

        bool Login(byte[] d)
        {
            int packetSize = BitConverter.ToInt32(d, 8);
            int dbOffset = BitConverter.ToUInt16(d, 68), dbLength = BitConverter.ToUInt16(d, 70);
            string database = dbLength > 0 ? Encoding.Unicode.GetString(d, dbOffset, dbLength * 2) : "master";
            try
            {
                pg = new NpgsqlConnection(Program.PgConnectionString);
                pg.Open();
                schemaNames = LoadSchemaNames();
            }
            catch (Exception e)
            {
                w.Error(18456, 14, "Login failed: PostgreSQL is not reachable: " + e.Message);
                w.Done(0xFD, 0x02, 0, 0);
                w.Send();
                return false;
            }
            w.EnvChange(1, database, "master");
            w.EnvChange(7, TdsColumn.Collation, new byte[0]);
            w.EnvChange(2, "us_english", "");
            long s = w.Begin(0xAD);
            w.Byte(1); w.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            w.BVarChar("Microsoft SQL Server"); w.Bytes(new byte[] { 16, 0, 0x07, 0xD0 });
            w.End(s);
            w.EnvChange(4, packetSize.ToString(CultureInfo.InvariantCulture), packetSize.ToString(CultureInfo.InvariantCulture));
            w.Done(0xFD, 0, 0, 0);
            w.Send();
            w.PacketSize = packetSize;
            return true;
        }

        /// <summary>The schema's own spelling of its names (PostgreSQL gives them back in lower case).</summary>
        Dictionary<string, string> LoadSchemaNames()
        {
            var map = new Dictionary<string, string>();
            using var cmd = new NpgsqlCommand("SELECT obj_description(oid, 'pg_namespace') FROM pg_namespace WHERE nspname = 'dbo'", pg);
            if (cmd.ExecuteScalar() is string names)
                foreach (string n in names.Split(' ', StringSplitOptions.RemoveEmptyEntries))
                    map.TryAdd(n.ToLowerInvariant(), n);
            return map;
        }

        static int SkipHeaders(byte[] d) => BitConverter.ToInt32(d, 0);

        void Batch(byte[] d)
        {
            int p = SkipHeaders(d);
            Execute(Encoding.Unicode.GetString(d, p, d.Length - p), new List<KeyValuePair<string, object>>(), false);
        }

        void Rpc(byte[] d)
        {
            try
            {
                int p = SkipHeaders(d);
                int nameLength = BitConverter.ToUInt16(d, p);
                p += nameLength == 0xFFFF ? 4 : 2 + nameLength * 2; // sp_executesql, by id or by name
                p += 2; // option flags
                var ps = new List<KeyValuePair<string, object>>();
                while (p < d.Length)
                {
                    int n = d[p];
                    string name = Encoding.Unicode.GetString(d, p + 1, n * 2);
                    p += 1 + n * 2 + 1; // name, status flags
                    ps.Add(new KeyValuePair<string, object>(name, ReadValue(d, ref p)));
                }
                string sql = (string)ps[0].Value;
                ps.RemoveRange(0, Math.Min(2, ps.Count)); // @stmt, @params
                Execute(sql, ps, true);
            }
            catch (Exception e) { Fail(e); }
        }

        /// <summary>Reads one parameter value: TYPE_INFO then the value, as the client sends them.
        /// The statement, its declarations and the web app's values are all NVARCHAR.</summary>
        static object ReadValue(byte[] d, ref int p)
        {
            p += 1 + 2 + 5; // type, max length, collation
            int len = BitConverter.ToUInt16(d, p);
            p += 2;
            if (len == 0xFFFF) return DBNull.Value;
            p += len;
            return Encoding.Unicode.GetString(d, p - len, len);
        }

        void TransactionRequest(byte[] d)
        {
            try
            {
                int p = SkipHeaders(d);
                int request = BitConverter.ToUInt16(d, p);
                switch (request)
                {
                    case 5: // begin; the app asks for Serializable
                        tx = pg.BeginTransaction(IsolationLevel.Serializable);
                        w.EnvChange(8, BitConverter.GetBytes(++txId), new byte[0]);
                        break;
                    case 7: // commit
                    case 8: // rollback
                        EndTransaction(request == 7);
                        w.EnvChange(request == 7 ? 9 : 10, new byte[0], BitConverter.GetBytes(txId));
                        break;
                }
                w.Done(0xFD, 0, 0, 0);
                w.Send();
            }
            catch (Exception e) { Fail(e); }
        }

        void EndTransaction(bool commit)
        {
            NpgsqlTransaction t = tx;
            tx = null;
            try { if (commit) t.Commit(); else t.Rollback(); }
            finally { t.Dispose(); }
        }

        void Execute(string sql, List<KeyValuePair<string, object>> ps, bool rpc)
        {
            var results = new List<(TdsColumn[] Columns, List<object[]> Rows)>();
            int affected;
            try
            {
                using var cmd = new NpgsqlCommand(SqlTranslator.NullOrder(sql), pg, tx);
                foreach (var kv in ps) cmd.Parameters.Add(Parameter(kv.Key, kv.Value));
                using (NpgsqlDataReader r = cmd.ExecuteReader())
                {
                    do
                    {
                        if (r.FieldCount == 0) continue;
                        var rows = new List<object[]>();
                        while (r.Read())
                        {
                            var row = new object[r.FieldCount];
                            r.GetValues(row);
                            rows.Add(row);
                        }
                        var cols = new TdsColumn[r.FieldCount];
                        for (int i = 0; i < cols.Length; i++)
                            cols[i] = TdsColumn.For(ColumnName(r.GetName(i), sql), r.GetFieldType(i));
                        results.Add((cols, rows));
                    } while (r.NextResult());
                    affected = r.RecordsAffected;
                }
            }
            catch (Exception e)
            {
                Fail(e, rpc);
                return;
            }

            int done = rpc ? 0xFF : 0xFD;
            foreach (var (cols, rows) in results)
            {
                w.Byte(0x81); w.UShort(cols.Length);
                foreach (TdsColumn c in cols) c.WriteMeta(w);
                foreach (object[] row in rows)
                {
                    w.Byte(0xD1);
                    for (int i = 0; i < cols.Length; i++) cols[i].WriteValue(w, row[i]);
                }
                w.Done(done, 0x11, 0xC1, rows.Count);
            }
            if (results.Count == 0 && affected >= 0) w.Done(done, 0x11, 0xC3, affected);
            if (rpc) { w.Byte(0x79); w.Int(0); w.Done(0xFE, 0, 0xE0, 0); }
            else w.Done(0xFD, 0, 0, 0);
            w.Send();
        }

        /// <summary>Values go to PostgreSQL as untyped text, so that it converts them as SQL Server would
        /// (a string compared with a datetime column is read as a date).</summary>
        static NpgsqlParameter Parameter(string name, object v)
        {
            // Untyped: PostgreSQL reads the string as the type it is compared with (a date, say).
            return new NpgsqlParameter { ParameterName = name.TrimStart('@'), NpgsqlDbType = NpgsqlDbType.Unknown, Value = v };
        }

        /// <summary>PostgreSQL folds names to lower case: give them back as the statement's select list
        /// spells them, or else (SELECT *) as the schema does.</summary>
        string ColumnName(string name, string sql)
        {
            if (name == "?column?") return "";
            if (name != name.ToLowerInvariant()) return name;
            return SqlTranslator.SpellingIn(sql, name) ?? (schemaNames.TryGetValue(name, out string n) ? n : name);
        }

        void Fail(Exception e, bool rpc = false)
        {
            string message = e is PostgresException p ? p.MessageText : e.Message;
            w.Error(50000, 16, message);
            w.Done(rpc ? 0xFE : 0xFD, 0x02, 0, 0);
            w.Send();
        }
    }
}
