/*
 * Contract for record handlers over a SQL Server or Pervasive connection, with each outcome read
 * back through GetErrorCode.
 */
using System.Data.SqlClient;
using Pervasive.Data.SqlClient;

namespace DorraVo
{
    public interface ifSqlHandler
    {
        string ExecuteSqlKe(SqlConnection con, int operand, int key, string daten, string bedingung);
        string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung);
        int GetErrorCode();
        string GetSqlStatus();
    }
}
