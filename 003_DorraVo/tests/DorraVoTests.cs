using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using DorraVo;
using Npgsql;
using Xunit;

// Runs in the output folder, which holds the example's PARAM.INI and Btrieve data paths (the Pervasive
// databases kassepvsw and kassepvswli), against the servers that test.sh starts (SQL Server database "kasse").
public class DorraVoTests
{
    static readonly Random random = new Random();
    static readonly string server = "127.0.0.1" + (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("TDSPORT")) ? "" : "," + Environment.GetEnvironmentVariable("TDSPORT"));
    readonly IManagedIFSqlInterface ifsql = new InterfaceIfSqlImplementation();

    string Call(int operation, string type, string record, string condition, int errorCode = 0, int key = 0)
    {
        string answer = ifsql.SqlHandler(operation, key, type, record, condition);
        Assert.Equal(errorCode, ifsql.GetErrorCode());
        return answer;
    }

    /// <summary>Inserts a and b (b after a in key order), reads a by its key, updates it to a2 and reads that,
    /// reads the range a..b and walks it forward and back, deletes a and reads it: not found.</summary>
    void Jobs(string type, string a, string b, string a2, Func<string, string> key, string range, string delete)
    {
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, type, a, "");
        Call(2, type, b, "");
        Assert.Equal(a, Call(5, type, key(a), ""));
        Call(3, type, a2, "");
        Assert.Equal(a2, Call(5, type, key(a), ""));
        Assert.Equal(a2, Call(9, type, "", range));
        Assert.Equal(b, Call(6, type, "", ""));
        Assert.Equal(a2, Call(7, type, "", ""));
        Assert.Equal("", Call(7, type, "", "", 4));
        Call(4, type, "", delete);
        Assert.Equal("", Call(5, type, key(a), "", 4));
        ifsql.CloseDatabase(0);
    }

    // yyMMdd|betrieb|kurz|lvart|zinr|arnr|mwebene|sign|quantity in thousandths|sign|amount in hundredths|bukz|
    static string Ke(int arnr, string menge, string bukz)
    {
        return "240105|01|AB|LV|00012|" + arnr.ToString("D5") + "|1|+|" + menge + "|-|000001234|" + bukz + "|";
    }

    [Theory]
    [InlineData("KE")]      // SQL Server
    [InlineData("KEPVSW")]  // Pervasive and Btrieve
    public void KE_bookings(string type)
    {
        int a = random.Next(10000, 99990);
        Jobs(type, Ke(a, "000002505", "X"), Ke(a + 1, "000000001", "X"), Ke(a, "000003125", "Y"), r => r,
            "kesqlarnr=" + a + "-" + (a + 1), "kesqldat=240105|kesqlarnr=" + a);
    }

    static object Sql(string sql)
    {
        using (var con = new NpgsqlConnection(new NpgsqlConnectionStringBuilder
        {
            Host = Environment.GetEnvironmentVariable("PGHOST") ?? "127.0.0.1",
            Port = int.Parse(Environment.GetEnvironmentVariable("PGPORT") ?? "5432"),
            Username = "postgres",
            Database = "kassepvsw"
        }.ConnectionString))
        {
            con.Open();
            return new NpgsqlCommand(sql, con).ExecuteScalar();
        }
    }

    // A tax level that is no number refuses the insert (-1) and stores nothing; a new opening numbers on from the
    // file's highest id; where the file's key takes no duplicates, the second insert answers 5.
    [Fact]
    public void KE_Pervasive_inserts()
    {
        int a = random.Next(10000, 99990);
        Sql("CREATE UNIQUE INDEX kakesql_once" + a + " ON kakesql (kesqlarnr) WHERE kesqlarnr = " + (a + 2));
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, "KEPVSW", Ke(a, "000002505", "X").Replace("|1|+|", "|x|+|"), "", -1);
        Assert.Equal(0L, Sql("SELECT count(*) FROM kakesql WHERE kesqlarnr = " + a));
        Call(2, "KEPVSW", Ke(a, "000002505", "X"), "");
        ifsql.CloseDatabase(0);
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, "KEPVSW", Ke(a + 1, "000002505", "X"), "");
        Assert.Equal(2L, Sql("SELECT count(DISTINCT kesqlid) FROM kakesql WHERE kesqlarnr IN (" + a + ", " + (a + 1) + ")"));
        Call(2, "KEPVSW", Ke(a + 2, "000002505", "X"), "");
        Call(2, "KEPVSW", Ke(a + 2, "000002505", "X"), "", 5);
        ifsql.CloseDatabase(0);
    }

    static string Ga(string kurz, string motiv, long tinrka = 1205)
    {
        return kurz + "|Herr|Dr.|Huber|Hans|||Hauptstr. 1|||A|1010|Wien|0123||hans@x.at|K1||bem||00001234|01|" + tinrka.ToString("D16") + "|"
            + "+|000001250|4711|+|000005000|-|000000100|01|1|0000250|00010|1|0|001000|050000|1|M1|" + motiv + "||||||||M10|"
            + "01|00005|02|00010|00|00000|00|00000|00|00000|";
    }

    [Fact]
    public void Guests()
    {
        int n = random.Next(1000000, 9999998);
        string a = "G" + n, b = "G" + (n + 1);
        Jobs("GA", Ga(a, "M2"), Ga(b, "M2"), Ga(a, "NEU"), r => r.Substring(0, 9),
            "gasqlkurz >= '" + a + "'|gasqlkurz <= '" + b + "'", "gasqlkurz = '" + a + "'");
    }

    // Key 3 is the guest's chain till and table (ke, tinrka): the guest asked for, not the one of the call before.
    [Fact]
    public void Guest_by_till_table()
    {
        int n = random.Next(1000000, 9999998);
        string a = Ga("T" + n, "M2", n), b = Ga("T" + (n + 1), "M2", n + 1);
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, "GA", a, "");
        Call(2, "GA", b, "");
        Assert.Equal(a, Call(5, "GA", a, "", key: 3));
        ifsql.CloseDatabase(0);
    }

    static string Lock(string key, int wsnr, string host)
    {
        return key.PadRight(32) + "|" + wsnr + "|" + ("WS" + wsnr).PadRight(20) + "|" + host.PadRight(128) + "|";
    }

    [Theory]
    [InlineData("LOCK")]    // main database
    [InlineData("LOCKLI")]  // supplier database
    public void Locks(string type)
    {
        string a = "L" + random.Next(1000000, 9999999), b = a + "B";
        Jobs(type, Lock(a, 12, "kasse1"), Lock(b, 13, "kasse2"), Lock(a, 14, "kasse9"), r => r,
            "locksqlkey >= '" + a + "'|locksqlkey <= '" + b + "'", "locksqlkey = '" + a + "'");
    }

    static string Li(int nr, string name, string minbest)
    {
        return nr.ToString("D3") + "|" + name.PadRight(25) + "|" + "Zweig".PadRight(25) + "|" + "Gasse 2".PadRight(25) + "|"
            + "Graz".PadRight(25) + "|" + "0316".PadRight(25) + "|" + "liefert montags".PadRight(240) + "|030|" + "K77".PadRight(15)
            + "|" + "0317".PadRight(25) + "|" + "a@b.at".PadRight(30) + "|" + minbest + "|1|0|";
    }

    [Fact]
    public void Suppliers()
    {
        int n = random.Next(100, 998);
        string b = Li(n + 1, "Bauer", "000000000"), range = "lisqlnr >= " + n + "|lisqlnr <= " + (n + 1);
        Jobs("LI", Li(n, "Obsthof", "000001250"), b, Li(n, "Obsthof Neu", "000009999"), r => r, range, "lisqlnr = " + n);
        // The till goes on after CloseDatabase without opening it again: the range read and the delete still run.
        Assert.Equal(b, Call(9, "LI", "", range));
        ifsql.CloseDatabase(0);
        Call(4, "LI", "", "lisqlnr = " + (n + 1));
        Assert.Equal("", Call(5, "LI", b, "", 4));
    }

    // ke|table|sign|subtotal in hundredths|zei|name|wsnr|yyMMdd|hhmm|sperrereko|opened by|reart|dboxretr|
    static string Keti(long tinr, string sutisch, string name)
    {
        return "01|" + tinr.ToString("D16") + "|+|" + sutisch + "|1|" + name + "|012|240105|1230|0|01|BAR   |0|";
    }

    [Fact]
    public void Chain_till_tables()
    {
        long t = random.Next(100000, 999998);
        Jobs("KETI", Keti(t, "000002550", "KELLNER1"), Keti(t + 1, "000000100", "KELLNER2"), Keti(t, "000009999", "KELLNER9"),
            r => r.Substring(0, 20), "ketisqlke = '01'|ketisqltinr >= " + t + "|ketisqltinr <= " + (t + 1), "ketisqltinr = " + t);
    }

    // Op 10 reads the range from its last row: back (7) steps down, forward (6) up and then past the end.
    [Fact]
    public void Chain_till_tables_from_the_last()
    {
        long t = random.Next(1000000, 9999998);
        string a = Keti(t, "000002550", "KELLNER1"), b = Keti(t + 1, "000000100", "KELLNER2");
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, "KETI", a, "");
        Call(2, "KETI", b, "");
        Assert.Equal(b, Call(10, "KETI", "", "ketisqlke = '01'|ketisqltinr >= " + t + "|ketisqltinr <= " + (t + 1)));
        Assert.Equal(a, Call(7, "KETI", "", ""));
        Assert.Equal(b, Call(6, "KETI", "", ""));
        Assert.Equal("", Call(6, "KETI", "", "", 9));
        ifsql.CloseDatabase(0);
    }

    // Op 9 reads its range from the first row, also after op 10 read it from the last.
    [Theory]
    [InlineData("LI")]
    [InlineData("GA")]
    [InlineData("KETI")]
    [InlineData("LOCK")]
    [InlineData("LOCKLI")]
    public void A_range_read_after_one_from_the_last_starts_at_the_first(string type)
    {
        int n = random.Next(100, 998);
        Func<int, string> record = type == "LI" ? i => Li(i, "Obsthof", "000001250") : type == "GA" ? i => Ga("F" + i, "M2")
            : type == "KETI" ? i => Keti(i, "000000100", "KELLNER1") : (Func<int, string>)(i => Lock("F" + i, 12, "kasse1"));
        string column = type == "LI" ? "lisqlnr" : type == "GA" ? "gasqlkurz" : type == "KETI" ? "ketisqltinr" : "locksqlkey";
        string from = type == "LI" || type == "KETI" ? n.ToString() : "'F" + n + "'", to = from.Replace(n.ToString(), (n + 1).ToString());
        string range = column + " >= " + from + "|" + column + " <= " + to;
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, type, record(n), "");
        Call(2, type, record(n + 1), "");
        Assert.Equal(record(n + 1), Call(10, type, "", range));
        Assert.Equal(record(n), Call(9, type, "", range));
        Call(4, type, "", range);
        ifsql.CloseDatabase(0);
    }

    // A quote in a condition's value belongs to the value (a name like O'Brien): the range read and the delete find its row.
    [Theory]
    [InlineData("LOCK", "locksqlkey")]
    [InlineData("LOCKLI", "locksqlkey")]
    [InlineData("GA", "gasqlkurz")]
    [InlineData("KETI", "ketisqlname")]
    [InlineData("LI", "lisqlname")]
    public void A_quote_in_a_condition_value(string type, string column)
    {
        string name = "O'B" + random.Next(10000, 99999), condition = column + " = '" + name + "'";
        string record = type == "GA" ? Ga(name, "M2") : type == "KETI" ? Keti(random.Next(10000000, 99999999), "000000100", name)
            : type == "LI" ? Li(random.Next(100, 999), name, "000000000") : Lock(name, 12, "kasse1");
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, type, record, "");
        Assert.Equal(record, Call(9, type, "", condition));
        Call(4, type, "", condition);
        Assert.Equal("", Call(9, type, "", condition, 9));
        ifsql.CloseDatabase(0);
    }

    // A quoted number compares with a number column as the number (the till and table of a guest).
    [Fact]
    public void A_quoted_number_in_a_guest_condition()
    {
        string a = "Q" + random.Next(1000000, 9999999);
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Call(2, "GA", Ga(a, "M2"), "");
        Assert.Equal(Ga(a, "M2"), Call(9, "GA", "", "gasqlkurz = '" + a + "'|gasqltinrka = '1205'"));
        ifsql.CloseDatabase(0);
    }

    // A KE range read (9, and the unsorted 40) whose condition can't be read (a table number that is no number) or
    // run (no such field) gives -1, not the day's bookings or an empty success.
    [Fact]
    public void KE_range_read_with_a_bad_condition_gives_error_minus_1()
    {
        Assert.Equal(0, ifsql.OpenDatabase(1, "kasse", server, "", ""));
        Assert.Equal("", Call(9, "KEPVSW", "", "kesqldat=240105|kesqlzinr=zwölf", -1));
        Assert.Equal("", Call(9, "KEPVSW", "", "kesqlzinnr=12", -1));
        Assert.Equal("", Call(40, "KEPVSW", "", "kesqlzinnr=12", -1));
        ifsql.CloseDatabase(0);
    }

    [Fact]
    public void Opening_a_missing_SQL_Server_database_gives_error_1()
    {
        Assert.Equal(1, ifsql.OpenDatabase(1, "nosuchdatabase", server, "", ""));
    }

    [Fact]
    public void The_printer_file_is_the_first_or_last_PA_file_of_the_workstation_folder()
    {
        string ws = random.Next(100, 999).ToString();
        Directory.CreateDirectory("ws" + ws);
        foreach (string name in new[] { "PA002.bew", "PA001.bew", "XX000.bew" })
            File.WriteAllText(Path.Combine("ws" + ws, name), "");
        try
        {
            Assert.Equal("PA001.bew", ifsql.GetPrinterFileName(0, ws));
            Assert.Equal("PA002.bew", ifsql.GetPrinterFileName(2, ws));
            File.Delete(Path.Combine("ws" + ws, "PA001.bew"));
            File.Delete(Path.Combine("ws" + ws, "PA002.bew"));
            Assert.Equal("END", ifsql.GetPrinterFileName(0, ws));
        }
        finally
        {
            Directory.Delete("ws" + ws, true);
        }
    }

    // The front-end of the till folder (here a script in its place) is started for the workstation.
    [Fact]
    public void StartMaske_starts_the_front_end_of_the_till_folder_for_the_workstation()
    {
        File.WriteAllText("maske.exe", "#!/bin/sh\necho \"$@ $(pwd)\" > maske.txt\n");
        Process.Start("chmod", "+x maske.exe").WaitForExit();
        try
        {
            ifsql.StartMaske("001");
            string started = "";
            for (int i = 0; i < 100 && started == ""; i++, Thread.Sleep(100))
                started = File.Exists("maske.txt") ? File.ReadAllText("maske.txt").Trim() : "";
            Assert.Equal("001 " + Directory.GetCurrentDirectory(), started);
        }
        finally
        {
            File.Delete("maske.exe");
            File.Delete("maske.txt");
        }
    }
}
