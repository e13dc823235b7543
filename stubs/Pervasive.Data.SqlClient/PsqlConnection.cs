// Stand-in for PsqlConnection of Pervasive PSQL's ADO.NET provider (Pervasive.Data.SqlClient): it
// opens the PostgreSQL server of PGHOST/PGPORT/PGUSER (default 127.0.0.1:5432, postgres) through Npgsql.
using System;
using System.Data;
using System.Data.Common;
using System.Net;
using Npgsql;

namespace Pervasive.Data.SqlClient
{
    public class PsqlConnection
    {
        internal readonly NpgsqlConnection Npgsql = new NpgsqlConnection();
        string connectionString;

        public PsqlConnection() { }
        public PsqlConnection(string connectionString) { ConnectionString = connectionString; }

        /// <summary>"ServerDSN=db;ServerName=host" (or Server=host). The database is the DSN's name
        /// lowercased; without a DSN the server's own "postgres" database is opened.</summary>
        public string ConnectionString
        {
            get { return connectionString; }
            set { connectionString = value; Npgsql.ConnectionString = ToNpgsql(value); }
        }

        public ConnectionState State { get { return Npgsql.State; } }
        public void Open() { PsqlException.Run(() => { Npgsql.Open(); return 0; }); }
        public void Close() { Npgsql.Close(); }
        public void ChangeDatabase(string database) { PsqlException.Run(() => { Npgsql.ChangeDatabase(database.ToLowerInvariant()); return 0; }); }
        /// <summary>"Tables": one row a table of the database, its name in column table_name.</summary>
        public DataTable GetSchema(string collectionName) { return PsqlException.Run(() => Npgsql.GetSchema(collectionName)); }

        static string ToNpgsql(string pervasive)
        {
            var keys = new DbConnectionStringBuilder { ConnectionString = pervasive };
            object dsn, server;
            if (!keys.TryGetValue("ServerName", out server)) keys.TryGetValue("Server", out server);
            keys.TryGetValue("ServerDSN", out dsn);
            string host = ((server as string) ?? "").Trim();
            // This machine, under any of its names, is the PostgreSQL server of the environment.
            if (host == "" || IsThisMachine(host)) host = Env("PGHOST", "127.0.0.1");
            return new NpgsqlConnectionStringBuilder
            {
                Host = host,
                Port = int.Parse(Env("PGPORT", "5432")),
                Username = Env("PGUSER", "postgres"),
                Database = string.IsNullOrEmpty(dsn as string) ? "postgres" : ((string)dsn).Trim().ToLowerInvariant()
            }.ConnectionString;
        }

        static bool IsThisMachine(string host)
        {
            IPAddress ip;
            return IPAddress.TryParse(host, out ip) ? IPAddress.IsLoopback(ip)
                : string.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase)
                || string.Equals(host, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase)
                || string.Equals(host, Environment.MachineName, StringComparison.OrdinalIgnoreCase);
        }

        static string Env(string name, string fallback)
        {
            string value = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(value) ? fallback : value;
        }
    }
}
