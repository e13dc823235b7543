// Each job of the till's class as the host calls it, in a till folder of the test's own (the current
// folder, with PARAMTP.INI for the table plan's database on the SQL Server stand-in; TDSPORT, when set,
// names its port). Windows paths are written with backslashes, as the till passes them (MONO_IOMAP=all).
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using CSharpServer;
using LorreTec;
using Microsoft.Win32;
using Xunit;

public class InterfaceImplementationTests : IDisposable
{
  /// <summary>
  /// SQL Server's host,port form: the port is appended only when TDSPORT is set.
  /// </summary>
  static readonly string Server = "127.0.0.1" + (Environment.GetEnvironmentVariable("TDSPORT") == null ? "" : "," + Environment.GetEnvironmentVariable("TDSPORT"));
  static readonly string Basis = Path.Combine(Path.GetTempPath(), "kasse-016");
  /// <summary>
  /// xUnit creates a new instance for each test, so each test gets its own till folder under Basis.
  /// </summary>
  readonly string kasse = Directory.CreateDirectory(Path.Combine(Basis, Guid.NewGuid().ToString("N"))).FullName;

  static InterfaceImplementationTests()
  {
    if (Directory.Exists(Basis)) Directory.Delete(Basis, true);
  }
  readonly IManagedInterface server = new InterfaceImplementation();

  public InterfaceImplementationTests()
  {
    // The plan and the database update read the server, user and password from this file in the
    // till folder.
    File.WriteAllText(Path.Combine(kasse, "PARAMTP.INI"), "SQLSERVER=" + Server + "\r\nSQLUSER=sa\r\nSQLPW=sa\r\n");
    Environment.CurrentDirectory = kasse;
  }

  // The host closes the plan after each use; that also clears the plan state that all instances share.
  public void Dispose()
  {
    server.CloseTischplan();
    foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
  }

  string Datei(string name, string inhalt = "")
  {
    string pfad = Path.Combine(kasse, name);
    Directory.CreateDirectory(Path.GetDirectoryName(pfad));
    File.WriteAllText(pfad, inhalt);
    return pfad;
  }

  static void Sql(params string[] befehle)
  {
    using (var con = new SqlConnection("Server=" + Server + ";DataBase=Tischplan;User ID=sa;Password=sa"))
    {
      con.Open();
      foreach (string b in befehle) new SqlCommand(b, con).ExecuteNonQuery();
    }
  }

  // Rooms 1 "Saal" and 2 "Terrasse"; table 12 stands on the terrace, where the plan starts.
  frmTischplan PlanZeigen()
  {
    // Only Raum and Tischplan are emptied before the rows go in; ShowTischPlan must then return 0
    // and open the plan window.
    Sql("DELETE FROM Raum", "DELETE FROM Tischplan",
      "INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung, RaumFarbe, RaumSchriftart, SchriftGroesse, SchriftFarbe) VALUES (1, 1, 'Saal', -32768, 'Arial', 8, -16777216)",
      "INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung, RaumFarbe, RaumSchriftart, SchriftGroesse, SchriftFarbe) VALUES (2, 2, 'Terrasse', -32768, 'Arial', 8, -16777216)",
      "INSERT INTO Tischplan (ID, Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, ButtonTag, TischFarbe, TischRund, TischFarbe2, TischButton, Raum, Schriftgroesse, Schriftfarbe, Schriftart, Sichtbar, Tischkomma, Winkel) VALUES (1, '12', 20, 20, 60, 40, 'Button 1', -16744448, 0, -16744448, 1, 2, 9.75, -256, 'Arial', 1, 0, 0)");
    Assert.Equal(0, server.ShowTischPlan("Martina", 0, 0, 0, 0, 0, 2, 0, "01", "01", 1, 0, 0, "", kasse, 0, 0, 0, 0, "Bon 1", "", "", 1, 0, 0, 0, 0, 0));
    // Lets the message loop run, so the shown plan is in OpenForms before it is looked up.
    Application.DoEvents();
    return Application.OpenForms.OfType<frmTischplan>().Single();
  }

  static void Klick(Form plan, string name)
  {
    ((Button)plan.Controls.Find(name, true).Single()).PerformClick();
    Application.DoEvents();
  }

  [Fact]
  public void Table_12_chosen_on_the_number_pad_comes_back_with_its_room()
  {
    frmTischplan plan = PlanZeigen();
    Klick(plan, "btnTEN1");
    Klick(plan, "btnTEN2");
    Klick(plan, "btnTENOK");

    Assert.True(plan.IsDisposed);
    // Keys 1, 2 and OK choose table 12, which comes back as 1200; its room, 2, comes from the row
    // put in by PlanZeigen, and TischnummerNull sets the number back to 0.
    Assert.Equal(1200, server.GetTischNummer());
    Assert.Equal(2, server.GetRaumNummer());
    server.TischnummerNull();
    Assert.Equal(0, server.GetTischNummer());
  }

  [Fact]
  public void The_open_plan_takes_the_receipt_text_and_resets_and_closes()
  {
    frmTischplan plan = PlanZeigen();
    server.Bonsteuerung("Bon an Küche");
    Assert.Equal("Bon an Küche", plan.Controls.Find("lblBonst", true).Single().Text);
    server.SetBelegteTische99999();
    Assert.Equal(99999, plan.vglbelegteTischeDT);
    server.SetBelegteTischeNull();
    Assert.Equal(0, plan.vglbelegteTischeDT);
    plan.TischName = "Fenster";
    // Both the name and the bnTischnameInsert flag are set before GetTischName is read.
    plan.bnTischnameInsert = true;
    Assert.Equal("Fenster", server.GetTischName());
    server.SetTischNameNull();
    Assert.Equal("", server.GetTischName());
    Assert.Equal(0, server.GetTischBedienerAnzeigen());

    plan.Hide();
    // NurShow makes the hidden plan visible again; CloseTischplan then returns 0 and disposes it
    // without writing TischplanError.log.
    server.NurShow();
    Assert.True(plan.Visible);
    Assert.Equal(0, server.CloseTischplan());
    Assert.True(plan.IsDisposed);
    Assert.False(File.Exists("TischplanError.log"));
  }

  [DllImport("libX11")] static extern IntPtr XOpenDisplay(IntPtr name);
  [DllImport("libX11")] static extern int XSetInputFocus(IntPtr display, IntPtr window, int revertTo, IntPtr time);
  [DllImport("libX11")] static extern int XCloseDisplay(IntPtr display);

  [Fact]
  public void Keys_sent_to_the_plan_choose_a_table()
  {
    frmTischplan plan = PlanZeigen();
    // What a window manager does when the waiter touches the entry: focus to the plan's window and box.
    IntPtr x = XOpenDisplay(IntPtr.Zero);
    // The X server's input focus goes to the plan's window, so typed keys reach the plan; Focus on
    // the entry box then picks the control inside it.
    XSetInputFocus(x, plan.Handle, 2, IntPtr.Zero);
    XCloseDisplay(x);
    Application.DoEvents();
    plan.Controls.Find("txtTischeingabe", true).Single().Focus();

    // The text is in SendKeys form, with the digits followed by {ENTER} for the Enter key; the
    // plan turns 12 into 1200, as the number pad does.
    server.SetKeyCode("12{ENTER}");
    Application.DoEvents();
    Assert.Equal(1200, server.GetTischNummer());
  }

  [Fact]
  public void Spool_and_file_names_first_last_or_none()
  {
    // The files are written in the order 2, 1, 3, yet mode 1 gives PA0001 and mode 2 gives PA0003,
    // so the choice is by name; X.txt does not match the pattern.
    foreach (string n in new[] { "PA0002.bew", "PA0001.bew", "PA0003.bew", "X.txt" }) Datei(Path.Combine("ws01", n));
    Directory.CreateDirectory(Path.Combine(kasse, "ws02"));
    Datei("b.txt");
    Datei("a.txt");

    Assert.Equal("PA0001.bew", server.GetPrinterFileName(1, "01"));
    Assert.Equal("PA0003.bew", server.GetPrinterFileName(2, "01"));
    // An empty ws02 answers END; a missing ws03 answers an empty string and leaves
    // KassePrinterFile.log.
    Assert.Equal("END", server.GetPrinterFileName(1, "02"));
    Assert.Equal("", server.GetPrinterFileName(1, "03"));
    Assert.True(File.Exists("KassePrinterFile.log"));
    // a.txt comes first and b.txt last by name, though b.txt was written first; a pattern with no
    // match answers EOF.
    Assert.Equal("a.txt", server.GetFileNames(0, "*.txt"));
    Assert.Equal("b.txt", server.GetFileNames(2, "*.txt"));
    Assert.Equal("EOF", server.GetFileNames(1, "*.dat"));
  }

  [Fact]
  public void File_list_holds_the_bare_names()
  {
    Datei(Path.Combine("ws01", "PA0001.bew"));
    Datei(Path.Combine("ws01", "PA0002.bew"));
    Datei(Path.Combine("ws01", "X.txt"));

    // The path uses backslashes, as the till passes them; fileliste.txt gets one bare name per
    // line, sorted here because its order is not checked.
    server.GetFileListe(kasse + "\\ws01\\PA*.bew");
    Assert.Equal(new[] { "PA0001.bew", "PA0002.bew" }, File.ReadAllLines("fileliste.txt").OrderBy(n => n));
  }

  [Fact]
  public void Delete_reaches_one_folder_level_down_and_misses_no_folder()
  {
    string a = Datei("a1.tmp"), b = Datei(Path.Combine("sub", "a2.tmp")), c = Datei("a3.dat");

    // Mode 1 deletes matching files in the folder and one level below it, so sub/a2.tmp goes too
    // and a3.dat stays; a missing folder answers -2.
    Assert.Equal(0, server.DeleteFilename(1, kasse + "\\*.tmp"));
    Assert.False(File.Exists(a) || File.Exists(b));
    Assert.True(File.Exists(c));
    Assert.Equal(-2, server.DeleteFilename(0, kasse + "\\fehlt\\*.tmp"));
  }

  [Fact]
  public void Read_only_attribute_set_read_and_cleared()
  {
    Datei("bon.txt", "1");
    string bon = kasse + "\\bon.txt";

    Assert.Equal(0, server.SetAttribPlusR(bon));
    // GetAttrib answers 2 for a read-only file and 1 for a writable one. A missing file answers -2
    // on setting and a missing folder -3 on reading. A bare name answers -1, even though bon.txt
    // lies in the current folder.
    Assert.Equal(2, server.GetAttrib(bon));
    Assert.Equal(0, server.SetAttribMinusR(bon));
    Assert.Equal(1, server.GetAttrib(bon));
    Assert.Equal(-2, server.SetAttribPlusR(kasse + "\\fehlt.txt"));
    Assert.Equal(-3, server.GetAttrib(kasse + "\\fehlt\\bon.txt"));
    Assert.Equal(-1, server.GetAttrib("bon.txt"));
  }

  // GetFileDate answers the date of the file IsFileExisting looked up last (none for a missing one).
  [Fact]
  public void File_size_or_zero_and_its_date()
  {
    File.SetLastWriteTime(Datei("gross.txt", "12345"), new DateTime(2024, 1, 5, 10, 30, 0));
    File.SetLastWriteTime(Datei("leer.txt"), new DateTime(2023, 12, 31, 23, 59, 58));
    // The size is returned, so an empty file and a missing one both give 0; only GetFileDate tells
    // them apart, in day.month.year hours:minutes:seconds form.
    Assert.Equal(5, server.IsFileExisting(kasse + "\\gross.txt"));
    Assert.Equal("05.01.2024 10:30:00", server.GetFileDate());
    Assert.Equal(0, server.IsFileExisting(kasse + "\\leer.txt"));
    Assert.Equal("31.12.2023 23:59:58", server.GetFileDate());
    Assert.Equal(0, server.IsFileExisting(kasse + "\\fehlt.txt"));
    Assert.Equal("", server.GetFileDate());
  }

  [Fact]
  public void Programs_are_started_and_found_by_name()
  {
    string maske = Path.Combine(kasse, "maske"), ftp = Path.Combine(kasse, "FilialverwaltungFTP");
    // Copies of sleep under the two names the process checks look for, so each runs for 30 seconds
    // under a known name.
    File.Copy("/bin/sleep", maske);
    File.Copy("/bin/sleep", ftp);
    Assert.Equal(0, server.GetMaskeProcess());
    Assert.Equal(0, server.GetProcessFtp());
    try
    {
      Assert.Equal(1, server.StartOrdermanExe(maske, "30"));
      Assert.Equal(1, server.StartOrdermanExe(ftp, "30"));
      Assert.Equal(1, server.GetMaskeProcess());
      Assert.Equal(1, server.GetProcessFtp());
      Assert.Equal(1, server.GetProcess("maske"));
      Assert.Equal(1, server.GetOrdermanProcess("FilialverwaltungFTP"));
      Assert.Equal(0, server.GetProcess("keinsolcher"));
      Assert.Equal(-1, server.StartOrdermanExe(Path.Combine(kasse, "fehlt"), ""));
    }
    finally
    {
      // Kills by name, because the started processes would otherwise outlive the test.
      foreach (Process p in Process.GetProcessesByName("maske").Concat(Process.GetProcessesByName("FilialverwaltungFTP"))) p.Kill();
    }
  }

  [Fact]
  public void Host_name_and_ping_of_this_machine()
  {
    Assert.Equal(System.Net.Dns.GetHostName(), server.GetHostNameFromClient());
    Assert.Equal(1, server.PingHost("127.0.0.1"));
    // A null host answers -10 and writes ipFailure.txt into the till folder.
    Assert.Equal(-10, server.PingHost(null));
    Assert.True(File.Exists("ipFailure.txt"));
  }

  [Fact]
  public void Time_and_sleep()
  {
    // GetTime must parse as a time of day between one second before and two seconds after the
    // test's clock.
    Assert.InRange((DateTime.Now.TimeOfDay - TimeSpan.Parse(server.GetTime())).TotalSeconds, -1, 2);
    var uhr = Stopwatch.StartNew();
    server.SleepThread(500);
    Assert.InRange(uhr.ElapsedMilliseconds, 490, 5000);
  }

  [Fact]
  public void Kitchen_import_starts_the_program_under_the_registry_path()
  {
    // Points Mono's registry emulation into the till folder, so the key written below stays with
    // this test.
    Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(kasse, "registry"));
    string pck = Directory.CreateDirectory(Path.Combine(kasse, "pckueche")).FullName;
    Registry.LocalMachine.CreateSubKey(@"SOFTWARE\TORVONOR-SOFTWARE\PCKUECHE_KMG").SetValue("Pfad", pck);
    // A shell script under the .exe name. It sleeps a second before writing import.txt, and the
    // test reads that file right after the call, so GetPckuechePfad must wait for the import to
    // end.
    Datei(Path.Combine("pckueche", "kbk_vzimp.exe"), "#!/bin/sh\nsleep 1\necho importiert > import.txt\n");
    Process.Start("chmod", "+x " + Path.Combine(pck, "kbk_vzimp.exe")).WaitForExit();

    server.GetPckuechePfad();
    Assert.Equal(pck, File.ReadAllText("Pfad.txt"));
    Assert.Equal("importiert", File.ReadAllText("import.txt").Trim());
  }

  [Fact]
  public void Database_update_adds_the_missing_table_and_column()
  {
    // Removes one whole table and one column, so the update has to use both CREATE TABLE and ALTER
    // TABLE ADD.
    Sql("DROP TABLE Tischgelb", "ALTER TABLE BelegteTische DROP COLUMN Tischname");

    Assert.Equal(0, server.UpdateDatabase());
    // UpdateDatabase returns 0 before it has finished; the log appears up to 30 seconds later, and
    // the extra sleep lets the writing finish.
    for (int i = 0; i < 150 && !File.Exists("UpdateDB.log"); i++) Thread.Sleep(200);
    Thread.Sleep(200);
    using (var con = new SqlConnection("Server=" + Server + ";DataBase=Tischplan;User ID=sa;Password=sa"))
    {
      con.Open();
      // Tischgelb (Tischnummer, Bediener) and BelegteTische (Tischnummer, Bediener, Bediener2, Tischname)
      var r = new SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE LOWER(TABLE_NAME) IN ('tischgelb', 'belegtetische')", con);
      // Two columns of Tischgelb and four of BelegteTische make 6.
      Assert.Equal(6L, Convert.ToInt64(r.ExecuteScalar()));
    }
  }

  [Fact]
  public void SAP_booking_is_handed_on_with_the_personnel_number()
  {
    // The last argument, " 4711 ", is the personnel number with spaces around it.
    Assert.Equal(0, server.fSAPAbbuchen(4711, 1, 1250, "100", "kasse", "geheim", "DE", "sap01", "KAS", "00", " 4711 "));
    string[] buchung = File.ReadAllLines("SAPBuchungen.txt").Single().Split('\t');
    // Fields 1 to 6 of the single tab-separated line: the first argument, the trimmed personnel
    // number, then 1, 1250, 100 and kasse as passed.
    Assert.Equal(new[] { "4711", "4711", "1", "1250", "100", "kasse" }, buchung.Skip(1).Take(6));
  }
}
