// Stand-in for PsqlException and PsqlError of Pervasive PSQL's ADO.NET provider
// (Pervasive.Data.SqlClient) and for the Btrieve status codes of Pervasive.Data.StatusCode: a
// PostgreSQL error reaches the caller as a PsqlException.
using System;
using System.Data.Common;
using Npgsql;

namespace Pervasive.Data.SqlClient
{
    public class PsqlException : DbException
    {
        /// <summary>Pervasive's number for a database that does not exist.</summary>
        const int DatabaseMissing = -3398;

        internal PsqlException(NpgsqlException e) : base(e.Message, e)
        {
            var pg = e as PostgresException;
            Number = pg != null && pg.SqlState == PostgresErrorCodes.InvalidCatalogName ? DatabaseMissing : -1;
            Errors = new[] { new PsqlError { Number = Number } };
        }

        public int Number { get; private set; }
        public PsqlError[] Errors { get; private set; }

        internal static T Run<T>(Func<T> work)
        {
            try { return work(); }
            catch (NpgsqlException e) { throw new PsqlException(e); }
        }
    }

    public class PsqlError
    {
        public int Number { get; internal set; }
    }
}

namespace Pervasive.Data
{
    public static class StatusCode
    {
        /// <summary>Btrieve status 5: the key value is already there.</summary>
        public const int SB_STAT_DUPLICATE_KEY_VALUE = 5;
    }
}
