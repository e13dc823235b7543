/*
 * Each test gets a temporary data folder whose psql subfolder holds an empty variant.ddf and a
 * database.txt naming btrvtipl. The test inserts its own rows with SQL, drives BtrvAccessTipl
 * through that folder, and reads ErrorCode, ErrorStatusMeldung, info.log or the returned tables.
 * Dispose deletes only rows whose key starts with "~" or whose ID is above 9000, so other rows
 * stay.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using Npgsql;
using Xunit;

// 015's jobs through BtrvAccessTipl on the BtLib stand-in: rows that the test inserts into the database
// btrvtipl (015_BtrvAccessTipl/sql) of the PostgreSQL server that test.sh starts. The test's guest keys
// begin with "~", so that they sort after the example's guests.
public class BtrvAccessTiplTests : IDisposable
{
    readonly string dir = Path.Combine(Path.GetTempPath(), "btrvtipl-" + Guid.NewGuid().ToString("N"));

    public BtrvAccessTiplTests()
    {
        Directory.CreateDirectory(Path.Combine(dir, "psql"));
        File.WriteAllText(Path.Combine(dir, "psql", "variant.ddf"), "");
        File.WriteAllText(Path.Combine(dir, "psql", "database.txt"), "btrvtipl");
        // Three guests: ~T1 and ~T2 share the second field ~1, with numbers 5 and 7, and ~T3 has
        // ~2 and 8; the fourth field is the key-2 value.
        Sql("INSERT INTO kagasql VALUES ('~T1', '~1', 5, '~K1'), ('~T2', '~1', 7, '~K2'), ('~T3', '~2', 8, '~K3')");
    }

    static void Sql(string sql)
    {
        using (var con = new NpgsqlConnection(new NpgsqlConnectionStringBuilder
        {
            Host = Environment.GetEnvironmentVariable("PGHOST") ?? "127.0.0.1",
            Port = int.Parse(Environment.GetEnvironmentVariable("PGPORT") ?? "5432"),
            Username = "postgres",
            Database = "btrvtipl"
        }.ConnectionString))
        {
            con.Open();
            new NpgsqlCommand(sql, con).ExecuteNonQuery();
        }
    }

    BtrvAccessTipl.BtrvAccessTipl Open()
    {
        var btrv = new BtrvAccessTipl.BtrvAccessTipl(Path.Combine(dir, "psql"));
        btrv.OpenGaesteKartei();
        Assert.Equal(0, btrv.ErrorCode);
        return btrv;
    }

    [Fact]
    public void Open_without_a_data_path_reports_the_Btrieve_status_of_the_missing_dictionary()
    {
        // The folder fehlt does not exist, so opening fails with ErrorCode -1 and a message ending
        // in Btrieve status 12.
        var btrv = new BtrvAccessTipl.BtrvAccessTipl(Path.Combine(dir, "fehlt"));
        btrv.OpenGaesteKartei();
        Assert.Equal(-1, btrv.ErrorCode);
        Assert.StartsWith("Open Btrieve kalocksql Datenbank ", btrv.ErrorStatusMeldung);
        Assert.EndsWith(" 12", btrv.ErrorStatusMeldung);
    }

    [Fact]
    public void Open_without_variant_ddf_reports_it_and_GetTiplanData_gives_nothing()
    {
        File.Delete(Path.Combine(dir, "psql", "variant.ddf"));
        var btrv = new BtrvAccessTipl.BtrvAccessTipl(Path.Combine(dir, "psql"));
        btrv.OpenGaesteKartei();
        Assert.Equal(-1, btrv.ErrorCode);
        Assert.Null(btrv.GetTiplanData(1));
    }

    [Fact]
    public void GetGaesteGL_finds_a_guest_by_each_key_and_gives_4_when_none_fits()
    {
        var btrv = Open();
        var found = new[] { Tuple.Create(0, "~T2", 0m), Tuple.Create(1, "~2", 8m), Tuple.Create(2, "~K3", 0m) };
        // Key 1 matches only when both parts fit: ~2 with 8 finds ~T3, but ~2 with 5 finds
        // nothing, because 5 belongs to ~1.
        var missing = new[] { Tuple.Create(0, "~T9", 0m), Tuple.Create(1, "~2", 5m), Tuple.Create(2, "~K9", 0m) };
        foreach (var k in found)
        {
            btrv.GetGaesteGL(k.Item1, k.Item2, k.Item3);
            Assert.True(btrv.ErrorCode == 0, "key" + k.Item1 + " " + k.Item2);
        }
        foreach (var k in missing)
        {
            btrv.GetGaesteGL(k.Item1, k.Item2, k.Item3);
            Assert.True(btrv.ErrorCode == 4, "key" + k.Item1 + " " + k.Item2);
        }
        btrv.CloseBtrieveDatabase();
    }

    [Fact]
    public void GetGaesteGRGL_logs_how_many_guests_it_read_from_the_key_to_the_end()
    {
        var btrv = Open();
        string cwd = Environment.CurrentDirectory;
        // info.log is written to the current folder, so the test moves there and restores the old
        // folder in finally.
        Environment.CurrentDirectory = dir;
        try
        {
            // From ~T2 to the end lie ~T2 and ~T3, so the second log line ends with 2.
            btrv.GetGaesteGRGL(0, "~T2", 0);
            string[] log = File.ReadAllLines(Path.Combine(dir, "info.log"));
            Assert.Equal(2, log.Length);
            Assert.EndsWith(" 2", log[1]);

            // ~U sorts after every ~T key, so nothing is read; the log then has a single line,
            // which shows that info.log is rewritten on each call, not appended to.
            btrv.GetGaesteGRGL(0, "~U", 0);
            Assert.Single(File.ReadAllLines(Path.Combine(dir, "info.log")));
        }
        finally { Environment.CurrentDirectory = cwd; }
    }

    [Fact]
    public void GetTiplanData_gives_the_tables_labels_and_bitmaps_of_the_room()
    {
        Sql("INSERT INTO katpsqltipl (ID, Bezeichnung, Raum, Personen) VALUES (9001, 'T1', 901, 4), (9002, 'T2', 902, 2), (9003, 'T3', 901, 6)");
        Sql("INSERT INTO katpsqllabel (ID, Bezeichnung, Raum) VALUES (9001, 'Bar', 901), (9002, 'Tor', 902)");
        Sql("INSERT INTO katpsqlbitm (ID, Bezeichnung, Raum) VALUES (9001, 'baum.bmp', 902), (9002, 'pflanze.bmp', 901)");

        DataTable[] plan = Open().GetTiplanData(901);

        // Only room 901's rows come back: tables T1 and T3 in plan[0], label Bar in plan[1] and
        // bitmap pflanze.bmp in plan[2]; the table name is trimmed of any padding.
        Assert.Equal(new[] { "T1:4", "T3:6" }, plan[0].Rows.Cast<DataRow>().Select(r => r["Bezeichnung"].ToString().Trim() + ":" + r["Personen"]));
        Assert.Equal(new[] { "Bar" }, plan[1].Rows.Cast<DataRow>().Select(r => r["Bezeichnung"].ToString()));
        Assert.Equal(new[] { "pflanze.bmp" }, plan[2].Rows.Cast<DataRow>().Select(r => r["Bezeichnung"].ToString()));
    }

    public void Dispose()
    {
        Sql("DELETE FROM kagasql WHERE gasqlkurz LIKE '~%'");
        Sql("DELETE FROM katpsqltipl WHERE ID > 9000; DELETE FROM katpsqllabel WHERE ID > 9000; DELETE FROM katpsqlbitm WHERE ID > 9000");
        Directory.Delete(dir, true);
    }
}
