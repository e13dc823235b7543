// Stand-in for PsqlDataReader and PsqlDataAdapter of Pervasive PSQL's ADO.NET provider
// (Pervasive.Data.SqlClient): they read the rows of PostgreSQL through Npgsql.
using System.Data;
using Npgsql;

namespace Pervasive.Data.SqlClient
{
    public class PsqlDataReader
    {
        readonly NpgsqlDataReader r;
        internal PsqlDataReader(NpgsqlDataReader reader) { r = reader; }

        public bool HasRows { get { return r.HasRows; } }
        public bool Read() { return PsqlException.Run(() => r.Read()); }
        public void Close() { r.Close(); }
        public string GetString(int i) { return r.GetString(i); }
        public short GetInt16(int i) { return r.GetInt16(i); }
        public int GetInt32(int i) { return r.GetInt32(i); }
        public long GetInt64(int i) { return r.GetInt64(i); }
        public double GetDouble(int i) { return r.GetDouble(i); }
        public System.DateTime GetDateTime(int i) { return r.GetDateTime(i); }
        public DataTable GetSchemaTable() { return r.GetSchemaTable(); }
    }

    public class PsqlDataAdapter
    {
        readonly PsqlCommand command;
        public PsqlDataAdapter(PsqlCommand selectCommand) { command = selectCommand; }

        public int Fill(DataTable dataTable)
        {
            return PsqlException.Run(() => new NpgsqlDataAdapter(command.ToNpgsql()).Fill(dataTable));
        }

        public int Fill(DataSet dataSet, string srcTable)
        {
            return PsqlException.Run(() => new NpgsqlDataAdapter(command.ToNpgsql()).Fill(dataSet, srcTable));
        }
    }
}
