// Stand-in for BtLib.Ddf of the managed Btrieve wrapper BtLib: the dictionary of a data path. Its
// Btrieve files are the tables of the PostgreSQL database that the file database.txt in the data
// path names (lowercased), on the server of PGHOST/PGPORT/PGUSER (default 127.0.0.1:5432, postgres),
// the same tables that the Pervasive stand-in serves for that database's SQL.
using System;
using System.IO;
using Npgsql;

namespace BtLib
{
    public class Ddf
    {
        readonly string connectionString;

        public Ddf(string path)
        {
            string setting = Path.Combine(path, "database.txt");
            if (!File.Exists(setting)) throw new Exception(setting + " not found", 12);
            connectionString = new NpgsqlConnectionStringBuilder
            {
                Host = Env("PGHOST", "127.0.0.1"),
                Port = int.Parse(Env("PGPORT", "5432")),
                Username = Env("PGUSER", "postgres"),
                Database = File.ReadAllText(setting).Trim().ToLowerInvariant()
            }.ConnectionString;
        }

        public Record GetRecord(string table) { return new Record(this, table.ToLowerInvariant()); }

        /// <summary>Runs work on an open connection; a PostgreSQL failure becomes a Btrieve status.</summary>
        internal T Run<T>(Func<NpgsqlConnection, T> work)
        {
            try
            {
                using (var con = new NpgsqlConnection(connectionString))
                {
                    con.Open();
                    return work(con);
                }
            }
            catch (NpgsqlException e)
            {
                var pg = e as PostgresException;
                string state = pg?.SqlState;
                throw new Exception(pg?.MessageText ?? e.Message, state == PostgresErrorCodes.UndefinedTable || state == PostgresErrorCodes.InvalidCatalogName ? 12
                    : pg != null ? 2 : 20);
            }
        }

        static string Env(string name, string fallback)
        {
            string value = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(value) ? fallback : value;
        }
    }
}
