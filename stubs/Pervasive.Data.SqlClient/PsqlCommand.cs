// Stand-in for PsqlCommand, PsqlParameter, PsqlParameterCollection and PsqlDbType of Pervasive
// PSQL's ADO.NET provider (Pervasive.Data.SqlClient): the command runs on PostgreSQL through Npgsql,
// its Pervasive SQL rewritten where PostgreSQL writes it differently.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using Npgsql;
using NpgsqlTypes;

namespace Pervasive.Data.SqlClient
{
    public class PsqlCommand
    {
        public PsqlCommand() { }
        public PsqlCommand(string cmdText) { CommandText = cmdText; }
        public PsqlCommand(string cmdText, PsqlConnection connection) { CommandText = cmdText; Connection = connection; }

        public string CommandText { get; set; }
        public CommandType CommandType { get; set; } = CommandType.Text;
        public PsqlConnection Connection { get; set; }
        public PsqlParameterCollection Parameters { get; } = new PsqlParameterCollection();

        public int ExecuteNonQuery()
        {
            return PsqlException.Run(() =>
            {
                // CREATE DATABASE [IF NOT EXISTS] name DICTIONARY_PATH '..' DATA_PATH '..': the paths
                // are Pervasive's folders; PostgreSQL keeps its own.
                var m = Regex.Match(CommandText, @"^\s*CREATE\s+DATABASE\s+(IF\s+NOT\s+EXISTS\s+)?(\w+)", RegexOptions.IgnoreCase);
                if (!m.Success) return ToNpgsql().ExecuteNonQuery();
                string name = m.Groups[2].Value.ToLowerInvariant();
                var exists = new NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = $1", Connection.Npgsql);
                exists.Parameters.Add(new NpgsqlParameter { Value = name });
                if (m.Groups[1].Success && (long)exists.ExecuteScalar() > 0) return -1;
                return new NpgsqlCommand("CREATE DATABASE " + name, Connection.Npgsql).ExecuteNonQuery();
            });
        }

        public PsqlDataReader ExecuteReader() { return ExecuteReader(CommandBehavior.Default); }
        public PsqlDataReader ExecuteReader(CommandBehavior behavior)
        {
            return new PsqlDataReader(PsqlException.Run(() => ToNpgsql().ExecuteReader(behavior)));
        }

        /// <summary>The same command for Npgsql: "?" parameters become $1, $2 ... in the order added.</summary>
        internal NpgsqlCommand ToNpgsql()
        {
            var cmd = new NpgsqlCommand(CommandType == CommandType.Text ? ToPostgres(CommandText) : CommandText, Connection.Npgsql) { CommandType = CommandType };
            foreach (var p in Parameters.Items)
            {
                var np = new NpgsqlParameter { Value = p.Value ?? DBNull.Value, Size = p.Size };
                if (p.PsqlDbType.HasValue) np.NpgsqlDbType = (NpgsqlDbType)p.PsqlDbType.Value;
                else if (p.Value is string) np.NpgsqlDbType = NpgsqlDbType.Unknown;   // typed by its place, as a literal
                cmd.Parameters.Add(np);
            }
            return cmd;
        }

        static readonly string[] TextFunctions = { "RTRIM", "LCASE" };

        internal static string ToPostgres(string sql)
        {
            if (Regex.IsMatch(sql, @"^\s*CREATE\s", RegexOptions.IgnoreCase))
            {
                // Pervasive's own file binding, unchangeable keys and case-insensitive columns go;
                // index names (key0, Key1 ...) are per table in Pervasive and become <table>_<name>.
                sql = Regex.Replace(sql, @"\s+IN\s+DICTIONARY\s+USING\s+'[^']*'|\bNOT\s+MODIFIABLE\b|\bCASE\b", "", RegexOptions.IgnoreCase);
                return Regex.Replace(sql, @"\bINDEX\s+(\w+)\s+ON\s+(\w+)", "INDEX $2_$1 ON $2", RegexOptions.IgnoreCase);
            }
            sql = Regex.Replace(sql, @"^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", RegexOptions.IgnoreCase);
            var t = Regex.Matches(sql, @"'(?:[^']|'')*'|\w+|\s+|.").Cast<Match>().Select(x => x.Value).ToList();
            int n = 0;
            for (int i = 0; i < t.Count; i++)
            {
                if (t[i] == "?") t[i] = "$" + ++n;
                else if (t[i] == "+" && (IsText(t, i, -1) || IsText(t, i, 1))) t[i] = "||";
            }
            for (int i = 0; i < t.Count; i++)
                if (t[i].Equals("LCASE", StringComparison.OrdinalIgnoreCase)) t[i] = "LOWER";
            return string.Concat(t);
        }

        /// <summary>Whether the operand before (step -1) or after (step 1) token i is a string
        /// literal or a call of a text function.</summary>
        static bool IsText(List<string> t, int i, int step)
        {
            do i += step; while (i >= 0 && i < t.Count && t[i].Trim() == "");
            if (i < 0 || i >= t.Count) return false;
            if (t[i].StartsWith("'")) return true;
            if (step < 0 && t[i] == ")")
            {
                for (int depth = 0; i >= 0; i--)
                    if (t[i] == ")") depth++;
                    else if (t[i] == "(" && --depth == 0) break;
                do i--; while (i >= 0 && t[i].Trim() == "");
                if (i < 0) return false;
            }
            return TextFunctions.Contains(t[i].ToUpperInvariant());
        }
    }

    public class PsqlParameter
    {
        public PsqlParameter(string parameterName, object value) { ParameterName = parameterName; Value = value; }
        public string ParameterName { get; set; }
        public object Value { get; set; }
        internal PsqlDbType? PsqlDbType;
        internal int Size;
    }

    /// <summary>The parameters in the order of the command's "?" marks; their names are not used.</summary>
    public class PsqlParameterCollection
    {
        internal readonly List<PsqlParameter> Items = new List<PsqlParameter>();
        public PsqlParameter Add(PsqlParameter value) { Items.Add(value); return value; }
        public PsqlParameter Add(string parameterName, PsqlDbType dbType) { return Add(parameterName, dbType, 0); }
        public PsqlParameter Add(string parameterName, PsqlDbType dbType, int size)
        {
            return Add(new PsqlParameter(parameterName, null) { PsqlDbType = dbType, Size = size });
        }
    }

    public enum PsqlDbType
    {
        BigInt = NpgsqlDbType.Bigint,
        Char = NpgsqlDbType.Char,
        Date = NpgsqlDbType.Date,
        Double = NpgsqlDbType.Double,
        Integer = NpgsqlDbType.Integer,
        PvarChar = NpgsqlDbType.Varchar,
        SmallInt = NpgsqlDbType.Smallint,
        Text = NpgsqlDbType.Text
    }
}
