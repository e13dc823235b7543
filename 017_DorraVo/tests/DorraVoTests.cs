using System;
using System.Data.SqlClient;
using DorraVo;
using Xunit;

// Runs against the SQL Server stand-in on 127.0.0.1:1433 that test.sh starts (database "kasse" on PostgreSQL).
public class DorraVoTests
{
    [Fact]
    public void A_KE_booking_inserted_is_read_back_by_get_equal()
    {
        var dorraVo = new InterfaceIfSqlImplementation();
        Assert.Equal(0, dorraVo.OpenDatabase(1, "kasse", "127.0.0.1", "", ""));
        string arnr = new Random().Next(10000, 99999).ToString();
        // yyMMdd|betrieb|kurz|lvart|zinr|arnr|mwebene|sign|quantity in thousandths|sign|amount in hundredths|bukz|
        string record = "240105|01|AB|LV|00012|" + arnr + "|1|+|000002500|-|000001234|X|";
        dorraVo.SqlHandler(2, 0, "KE", record, "");
        Assert.Equal(record, dorraVo.SqlHandler(5, 0, "KE", "", "kesqldat=240105|kesqlbetrieb=1|kesqlkurz=AB|kesqllvart=LV|kesqlzinr=12|kesqlarnr=" + arnr + "|kesqlmwebene=1"));
        Assert.Equal("", dorraVo.SqlHandler(5, 0, "KE", "", "kesqldat=240106|kesqlarnr=" + arnr));
    }

    [Fact]
    public void Opening_a_missing_database_gives_error_1()
    {
        Assert.Equal(1, new InterfaceIfSqlImplementation().OpenDatabase(1, "nosuchdatabase", "127.0.0.1", "", ""));
    }

    [Fact]
    public void A_bad_statement_reaches_the_caller_as_SqlException()
    {
        using (var con = new SqlConnection("Data Source=127.0.0.1;Initial Catalog=kasse;User ID=kasse;Password=kasse"))
        {
            con.Open();
            var e = Assert.Throws<SqlException>(() => new SqlCommand("SELECT * FROM [nosuchtable]", con).ExecuteNonQuery());
            Assert.Equal(208, e.Number);
        }
    }
}
