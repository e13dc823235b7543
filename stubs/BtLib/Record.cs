// Stand-in for BtLib.Record of the managed Btrieve wrapper BtLib: one Btrieve file, here the table of
// the same name in the data path's PostgreSQL database. The record buffer is the Hashtable itself
// (field name -> value, in any case). A key is one of the table's indexes: Index names it as the
// callers write it (index <table>_<name lowercased>, as the Pervasive stand-in names them),
// IndexNumber counts the indexes in the order the schema created them; the later setting counts.
// The position is the current record (its key values and row), so GetNext reads the rows live.
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Npgsql;

namespace BtLib
{
    public class Record : Hashtable
    {
        readonly Ddf ddf;
        readonly string table;
        DataTable columns;
        Dictionary<string, string> types;
        List<KeyValuePair<string, string[]>> keys;
        string index;
        short indexNumber;
        object[] position;
        bool open;

        internal Record(Ddf ddf, string table) : base(System.StringComparer.OrdinalIgnoreCase)
        {
            this.ddf = ddf;
            this.table = table;
        }

        public string Index { set { index = value; } }
        public short IndexNumber { set { indexNumber = value; index = null; } }

        public short Open()
        {
            ddf.Run(con =>
            {
                columns = new DataTable(table);
                types = new Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);
                using (var r = new NpgsqlCommand("SELECT * FROM \"" + table + "\" LIMIT 0", con).ExecuteReader())
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        columns.Columns.Add(r.GetName(i), r.GetFieldType(i));
                        types[r.GetName(i)] = r.GetDataTypeName(i);
                    }
                var cmd = new NpgsqlCommand(@"SELECT c.relname, array(SELECT a.attname::text FROM unnest(x.indkey::int2[]) WITH ORDINALITY k(n, o)
                    JOIN pg_attribute a ON a.attrelid = x.indrelid AND a.attnum = k.n ORDER BY k.o)
                    FROM pg_index x JOIN pg_class c ON c.oid = x.indexrelid WHERE x.indrelid = $1::regclass ORDER BY x.indexrelid", con);
                cmd.Parameters.Add(new NpgsqlParameter { Value = table });
                keys = new List<KeyValuePair<string, string[]>>();
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) keys.Add(new KeyValuePair<string, string[]>(r.GetString(0), (string[])r.GetValue(1)));
                return 0;
            });
            open = true;
            position = null;
            return 0;
        }

        public void Close() { open = false; }

        /// <summary>Status 0, 4 key not found (GetEqual), 9 end of file, 3 not open, 6 no such key,
        /// 8 no current record (GetNext), 1 an operation that is not a read.</summary>
        public short Read(Operation op)
        {
            if (!open) return 3;
            string[] key = Key();
            if (key == null) return 6;
            string list = string.Join(", ", key.Select(Quote));
            var values = new List<object>();
            string where;
            switch (op)
            {
                case Operation.GetFirst:
                    where = "";
                    break;
                case Operation.GetEqual:
                    values.AddRange(key.Select(c => this[c]));
                    where = " WHERE " + string.Join(" AND ", key.Select((c, i) => Quote(c) + " = " + Param(c, i)));
                    break;
                case Operation.GetGreaterOrEqual:
                    values.AddRange(key.Select(c => this[c]));
                    where = " WHERE (" + list + ") >= (" + string.Join(", ", key.Select(Param)) + ")";
                    break;
                case Operation.GetNext:
                    if (position == null) return 8;
                    values.AddRange(key.Select(c => position[columns.Columns.IndexOf(c) + 1]));
                    values.Add(position[0]);
                    where = " WHERE (" + list + ", ctid) > (" + string.Join(", ", key.Select(Param)) + ", $" + (key.Length + 1) + ")";
                    break;
                default:
                    return 1;
            }
            object[] row = Fetch("SELECT ctid, * FROM \"" + table + "\"" + where + " ORDER BY " + list + ", ctid LIMIT 1", key.Concat(new string[] { null }), values);
            if (row == null) return (short)(op == Operation.GetEqual ? 4 : 9);
            position = row;
            foreach (DataColumn c in columns.Columns) this[c.ColumnName] = row[c.Ordinal + 1];
            return 0;
        }

        /// <summary>Insert or Update (the current record) with the buffer's fields. Status 0, 5 duplicate
        /// key, 3 not open, 8 no current record (Update), 1 an operation that is not a write.</summary>
        public short Write(Operation op)
        {
            if (!open) return 3;
            string[] fields = columns.Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(ContainsKey).ToArray();
            var values = fields.Select(f => this[f]).ToList();
            string sql;
            if (op == Operation.Insert)
                sql = "INSERT INTO \"" + table + "\" (" + string.Join(", ", fields.Select(Quote)) + ") VALUES (" + string.Join(", ", fields.Select(Param)) + ")";
            else if (op == Operation.Update && position != null)
            {
                sql = "UPDATE \"" + table + "\" SET " + string.Join(", ", fields.Select((f, i) => Quote(f) + " = " + Param(f, i))) + " WHERE ctid = $" + (fields.Length + 1);
                values.Add(position[0]);
            }
            else return (short)(op == Operation.Update ? 8 : 1);
            try
            {
                object[] row = Fetch(sql + " RETURNING ctid, *", fields.Concat(new string[] { null }), values);
                if (row == null) return 8;
                position = row;
                return 0;
            }
            catch (Exception e) when (e.BtrieveStatus == 5) { return 5; }
        }

        public DataTable GetDataTable() { return columns.Clone(); }

        public void ClearData() { Clear(); }

        string[] Key()
        {
            if (index != null) return keys.Where(k => k.Key == table + "_" + index.ToLowerInvariant()).Select(k => k.Value).FirstOrDefault();
            return indexNumber >= 0 && indexNumber < keys.Count ? keys[indexNumber].Value : null;
        }

        static string Quote(string column) { return "\"" + column + "\""; }

        /// <summary>Parameter i + 1 in the type of the column, so that char columns compare blank-padded.</summary>
        string Param(string column, int i) { return "CAST($" + (i + 1) + " AS " + types[column] + ")"; }

        /// <summary>The first row of the query (ctid, then the table's columns), or null. Each value is
        /// given in the .NET type of its column (null: the ctid), converted from text as Btrieve
        /// reads a field's text: numbers with a decimal point, dates in ISO form.</summary>
        object[] Fetch(string sql, IEnumerable<string> valueColumns, List<object> values)
        {
            return ddf.Run(con =>
            {
                var cmd = new NpgsqlCommand(sql, con);
                foreach (var cv in valueColumns.Zip(values, (c, v) => new { c, v }))
                    cmd.Parameters.Add(new NpgsqlParameter
                    {
                        Value = cv.v == null || cv.v is System.DBNull ? System.DBNull.Value
                            : cv.c == null ? cv.v : System.Convert.ChangeType(cv.v, columns.Columns[cv.c].DataType, CultureInfo.InvariantCulture)
                    });
                try
                {
                    using (var r = cmd.ExecuteReader())
                    {
                        if (!r.Read()) return null;
                        var row = new object[r.FieldCount];
                        r.GetValues(row);
                        return row;
                    }
                }
                catch (PostgresException e) when (e.SqlState == PostgresErrorCodes.UniqueViolation)
                {
                    throw new Exception(e.Message, 5);
                }
            });
        }
    }
}
