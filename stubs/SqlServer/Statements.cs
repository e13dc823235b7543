// Stands in for Microsoft SQL Server's statement execution: takes the T-SQL of SQL batches and of
// sp_executesql calls, writes the few T-SQL forms that the project's statements use in PostgreSQL's
// words, runs them on PostgreSQL and answers with TDS result sets, row counts and errors; a stored
// procedure call runs the PostgreSQL function of that name.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;
using NpgsqlTypes;

namespace SqlServer {
    partial class Session {
        /// <summary>RPC: sp_executesql (ProcID 10) as SqlCommand sends a command with parameters, or a stored procedure.</summary>
        void Rpc(byte[] msg) {
            int p = AllHeaders(msg);
            int nameLength = BitConverter.ToUInt16(msg, p);
            string proc = nameLength == 0xFFFF ? "#" + BitConverter.ToUInt16(msg, p + 2) : Encoding.Unicode.GetString(msg, p + 2, nameLength * 2);
            p += nameLength == 0xFFFF ? 6 : 4 + nameLength * 2;
            var values = new List<KeyValuePair<string, object>>();
            while (p < msg.Length) {
                int length = msg[p];
                string name = Encoding.Unicode.GetString(msg, p + 1, length * 2);
                p += 1 + length * 2 + 1;   // name, status flags
                values.Add(new KeyValuePair<string, object>(name.TrimStart('@'), ReadValue(msg, ref p)));
            }
            if (proc != "#10" && !proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) {
                Procedure(proc.ToLowerInvariant(), values);
                return;
            }
            var parameters = new List<NpgsqlParameter>();
            for (int i = 2; i < values.Count; i++)    // 0: the statement, 1: the parameter declarations
                parameters.Add(new NpgsqlParameter(values[i].Key, NpgsqlDbType.Unknown) { Value = AsText(values[i].Value) });
            Execute((string)values[0].Value, parameters);
        }

        /// <summary>
        /// A stored procedure is the PostgreSQL function of its name (lowercased), called with the parameters by
        /// name. One that returns a set answers with its rows; another one's value is the count of the rows it
        /// changed, which SqlCommand.ExecuteNonQuery returns as for a procedure's INSERT or UPDATE.
        /// </summary>
        void Procedure(string name, List<KeyValuePair<string, object>> values) {
            object set;
            using (var cmd = new NpgsqlCommand("SELECT bool_or(proretset) FROM pg_proc WHERE proname = $1", pg, tx)) {
                cmd.Parameters.Add(new NpgsqlParameter { Value = name });
                set = cmd.ExecuteScalar();
            }
            if (!(set is bool)) {
                Error(2812, 16, "Could not find stored procedure '" + name + "'.");
                Done(0x02, 0, 0);
                return;
            }
            var parameters = new List<NpgsqlParameter>();
            var arguments = new List<string>();
            foreach (var v in values) {
                parameters.Add(new NpgsqlParameter(v.Key, NpgsqlDbType.Unknown) { Value = AsText(v.Value) });
                arguments.Add("\"" + v.Key.ToLowerInvariant() + "\" => @" + v.Key);
            }
            Execute("SELECT * FROM \"" + name + "\"(" + string.Join(", ", arguments) + ")", parameters, !(bool)set);
        }

        /// <summary>Reads one parameter's TYPE_INFO and value, for the types SqlClient sends for the project's SqlDbTypes.</summary>
        static object ReadValue(byte[] m, ref int p) {
            byte type = m[p++];
            switch (type) {
                case 0x26: case 0x6D: case 0x68: case 0x6F: {   // INTN, FLTN, BITN, DATETIMN
                    int n = m[p + 1];
                    p += 2 + n;
                    if (n == 0) return null;
                    int at = p - n;
                    if (type == 0x68) return m[at] != 0;
                    if (type == 0x6D) return n == 4 ? BitConverter.ToSingle(m, at) : BitConverter.ToDouble(m, at);
                    if (type == 0x6F) return n == 4
                        ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(m, at)).AddMinutes(BitConverter.ToUInt16(m, at + 2))
                        : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(m, at)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(m, at + 4) / 0.3));
                    return n == 1 ? m[at] : n == 2 ? BitConverter.ToInt16(m, at) : n == 4 ? BitConverter.ToInt32(m, at) : (object)BitConverter.ToInt64(m, at);
                }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: {   // NVARCHAR, NCHAR, VARCHAR, CHAR
                    Encoding enc = type == 0xE7 || type == 0xEF ? Encoding.Unicode : Ansi;
                    bool plp = BitConverter.ToUInt16(m, p) == 0xFFFF;
                    p += 7;
                    if (!plp) {
                        int n = BitConverter.ToUInt16(m, p);
                        p += 2;
                        if (n == 0xFFFF) return null;
                        p += n;
                        return enc.GetString(m, p - n, n);
                    }
                    long total = BitConverter.ToInt64(m, p);
                    p += 8;
                    if (total == -1) return null;
                    var sb = new StringBuilder();
                    for (int n; (n = BitConverter.ToInt32(m, p)) != 0; p += n) {
                        p += 4;
                        sb.Append(enc.GetString(m, p, n));
                    }
                    p += 4;
                    return sb.ToString();
                }
                case 0x63: case 0x23: {   // NTEXT, TEXT (a statement longer than 4000 characters)
                    p += 9;
                    int n = BitConverter.ToInt32(m, p);
                    p += 4;
                    if (n == -1) return null;
                    p += n;
                    return (type == 0x63 ? Encoding.Unicode : Ansi).GetString(m, p - n, n);
                }
            }
            throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
        }

        /// <summary>
        /// Parameters go to PostgreSQL untyped, as text that it reads as the type of the column they meet,
        /// as SQL Server converts a parameter to the column's type.
        /// </summary>
        static object AsText(object v) {
            if (v == null) return DBNull.Value;
            if (v is bool) return (bool)v ? "1" : "0";
            if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
            if (v is double) return ((double)v).ToString("R", CultureInfo.InvariantCulture);
            if (v is float) return ((float)v).ToString("R", CultureInfo.InvariantCulture);
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        /// <summary>The T-SQL that the project writes and PostgreSQL writes otherwise.</summary>
        static string Translate(string sql) {
            var sb = new StringBuilder();
            bool quoted = false;   // inside a string literal ('' inside one toggles twice)
            for (int i = 0, end; i < sql.Length; i++) {
                if (sql[i] == '\'') quoted = !quoted;
                if (!quoted && sql[i] == '[' && (end = sql.IndexOf(']', i)) > 0) {
                    // [name] -> "name"; PostgreSQL folds unquoted names to lower case
                    sb.Append('"').Append(sql.Substring(i + 1, end - i - 1).ToLowerInvariant()).Append('"');
                    i = end;
                } else sb.Append(sql[i]);
            }
            sql = Regex.Replace(sb.ToString(), @"^(\s*DELETE\s+)(?!FROM\b)", "$1FROM ", RegexOptions.IgnoreCase);   // DELETE t WHERE
            Match top = Regex.Match(sql, @"^(\s*SELECT\s+)TOP\s+(\d+)\s+(.*?);?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (top.Success) sql = top.Groups[1].Value + top.Groups[3].Value + " LIMIT " + top.Groups[2].Value;
            // the server's version and data folder
            sql = Regex.Replace(sql, @"@@VERSION\b", "version()", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"SERVERPROPERTY\('InstanceDefaultDataPath'\)", "current_setting('data_directory')", RegexOptions.IgnoreCase);
            return sql;
        }

        /// <summary>Runs a statement and answers with its result sets (COLMETADATA, ROWs) and DONE tokens; with
        /// count, the statement's one value is the count of rows changed.</summary>
        void Execute(string sql, List<NpgsqlParameter> parameters, bool count = false) {
            try {
                using (var cmd = new NpgsqlCommand(Translate(sql), pg, tx)) {
                    if (parameters != null) cmd.Parameters.AddRange(parameters.ToArray());
                    using (NpgsqlDataReader r = cmd.ExecuteReader()) {
                        if (count && r.Read()) Done(0x11, 0xE0, Convert.ToInt64(r.GetValue(0)));   // EXECUTE
                        else do {
                            if (r.FieldCount == 0) continue;
                            WriteColumns(r);
                            long rows = 0;
                            for (; r.Read(); rows++) WriteRow(r);
                            Done(0x11, 0xC1, rows);
                        } while (r.NextResult());
                        foreach (NpgsqlBatchCommand s in r.Statements)
                            if (s.StatementType == StatementType.Insert || s.StatementType == StatementType.Delete || s.StatementType == StatementType.Update)
                                Done(0x11, (ushort)(s.StatementType == StatementType.Insert ? 0xC3 : s.StatementType == StatementType.Delete ? 0xC4 : 0xC5), (long)s.Rows);
                    }
                }
                Done(0, 0, 0);
            } catch (Exception e) {
                var pe = e as PostgresException;
                string state = pe == null ? "" : pe.SqlState;
                // The SQL Server numbers of the commonest faults: no such table, no such column, syntax, duplicate key.
                int number = state == "42P01" ? 208 : state == "42703" ? 207 : state == "42601" ? 102 : state == "23505" ? 2627 : 50000;
                Error(number, 16, pe != null ? pe.MessageText : e.Message);
                Done(0x02, 0, 0);
            }
        }

        /// <summary>COLMETADATA: int2/int4/int8 as INTN, float4/float8 as FLTN, bool as BITN, timestamps as DATETIMN, the rest as NVARCHAR(MAX).</summary>
        void WriteColumns(NpgsqlDataReader r) {
            w.Write((byte)0x81);
            w.Write((ushort)r.FieldCount);
            for (int i = 0; i < r.FieldCount; i++) {
                w.Write(0);
                w.Write((ushort)0x09);   // nullable, updatable unknown
                Type t = r.GetFieldType(i);
                if (t == typeof(short) || t == typeof(int) || t == typeof(long)) { w.Write((byte)0x26); w.Write((byte)Size(t)); }
                else if (t == typeof(float) || t == typeof(double)) { w.Write((byte)0x6D); w.Write((byte)Size(t)); }
                else if (t == typeof(bool)) { w.Write((byte)0x68); w.Write((byte)1); }
                else if (t == typeof(DateTime)) { w.Write((byte)0x6F); w.Write((byte)8); }
                else { w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(Collation); }
                BVarChar(r.GetName(i));
            }
        }

        static int Size(Type t) {
            return t == typeof(short) ? 2 : t == typeof(int) || t == typeof(float) ? 4 : 8;
        }

        void WriteRow(NpgsqlDataReader r) {
            w.Write((byte)0xD1);
            for (int i = 0; i < r.FieldCount; i++) {
                Type t = r.GetFieldType(i);
                bool isNull = r.IsDBNull(i);
                if (t == typeof(short) || t == typeof(int) || t == typeof(long) || t == typeof(float) || t == typeof(double)) {
                    w.Write((byte)(isNull ? 0 : Size(t)));
                    if (isNull) continue;
                    if (t == typeof(short)) w.Write(r.GetInt16(i));
                    else if (t == typeof(int)) w.Write(r.GetInt32(i));
                    else if (t == typeof(long)) w.Write(r.GetInt64(i));
                    else if (t == typeof(float)) w.Write(r.GetFloat(i));
                    else w.Write(r.GetDouble(i));
                } else if (t == typeof(bool)) {
                    w.Write((byte)(isNull ? 0 : 1));
                    if (!isNull) w.Write((byte)(r.GetBoolean(i) ? 1 : 0));
                } else if (t == typeof(DateTime)) {
                    w.Write((byte)(isNull ? 0 : 8));
                    if (isNull) continue;
                    DateTime d = r.GetDateTime(i);
                    w.Write((int)(d.Date - new DateTime(1900, 1, 1)).TotalDays);
                    w.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                } else if (isNull) {
                    w.Write(-1L);
                } else {
                    byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(r.GetValue(i), CultureInfo.InvariantCulture));
                    w.Write((long)s.Length);
                    if (s.Length > 0) { w.Write(s.Length); w.Write(s); }
                    w.Write(0);
                }
            }
        }
    }
}
