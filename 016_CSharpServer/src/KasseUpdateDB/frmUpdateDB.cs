/*
 * Reads every table and column name of the Tischplan database once. Then, for each entry of
 * Tabellen, it creates the table with all its columns when the table is absent, or adds each
 * absent column with ALTER TABLE. Each command is written to an in-memory log after it has run.
 * The log ends with a success or error line; it is appended to UpdateDB.log and, when asked, shown
 * in a modal text window.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;
using LorreTec;

namespace KasseUpdateDB
{
  /// <summary>
  /// The till's database update: brings the table plan's database (Tischplan, reached as the plan
  /// reaches it, through PARAMTP.INI of the till folder) up to the tables and columns that the plan
  /// uses, creating what is missing. What was done goes to UpdateDB.log in the current folder.
  /// </summary>
  public class frmUpdateDB : Form
  {
    // Table: columns, in types that SQL Server takes as they are written.
    static readonly string[] Tabellen = {
      "Raum: RaumIndex int, RaumNummer int, RaumBezeichnung varchar(25), RaumFarbe bigint, RaumSchriftart varchar(20), SchriftGroesse float, SchriftFarbe bigint",
      "Tischplan: ID int, Bezeichnung char(10), ButtonX int, ButtonY int, SizeW int, SizeH int, ButtonTag char(20), TischFarbe bigint, TischRund smallint, TischFarbe2 bigint, TischButton smallint, Raum int, Schriftgroesse float, Schriftfarbe bigint, Schriftart varchar(20), Sichtbar smallint, Tischkomma smallint, Winkel smallint",
      "Label: ID int, Bezeichnung varchar(20), ButtonX int, ButtonY int, SizeW int, SizeH int, Labelfarbe bigint, Labelkursiv smallint, Labelfett smallint, LabelTag char(20), Raum int, Gedreht smallint",
      "Bitmaps: ID int, Bezeichnung varchar(50), ButtonX int, ButtonY int, ButtonW int, ButtonH int, ButtonTag char(20), Raum int",
      "TischZusammengelegt: ID int, Tischnummer char(20), Zusammengelegt char(20), Raum int",
      "BelegteTische: Tischnummer bigint, Bediener char(2), Bediener2 char(2), Tischname varchar(30)",
      "EingecheckteZimmer: Zimmernummer bigint, Gastname varchar(50), Gastname2 varchar(50), Tischnummer bigint, Gastinfo varchar(255)",
      "Stammgaeste: Tischnummer bigint, Gastname varchar(50), Gastname2 varchar(50)",
      "Uebungskellner: Bedienerkurzbez char(2)",
      "Zimmerzuordnung: Tischnummer bigint, Zimmernummer bigint",
      "Tischgelb: Tischnummer bigint, Bediener char(2)" };

    /// <summary>
    /// anzeigen: show what was done in this window (false when the till runs the update unseen).
    /// </summary>
    public void UpdateDatabase(bool anzeigen)
    {
      StringWriter log = new StringWriter();
      try
      {
        // clsSQLConnection is reached through the till folder, so an unset folder falls back to
        // the current one.
        if (string.IsNullOrEmpty(clsKassenverzeichnis.aktKassenverzeichnis))
          clsKassenverzeichnis.aktKassenverzeichnis = Environment.CurrentDirectory;
        clsSQLConnection param = new clsSQLConnection();
        using (SqlConnection con = new SqlConnection("Server=" + param.Server_name + ";DataBase=Tischplan;User ID=" + param.User_name + ";Password=" + param.Pass_wort))
        {
          con.Open();
          // Holds table names and table.column pairs, such as "Raum" and "Raum.RaumIndex",
          // ignoring case, so a single lookup answers both questions.
          HashSet<string> vorhanden = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
          using (SqlDataReader r = new SqlCommand("SELECT TABLE_NAME, COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS", con).ExecuteReader())
            while (r.Read())
            {
              vorhanden.Add(r.GetString(0));
              vorhanden.Add(r.GetString(0) + "." + r.GetString(1));
            }
          foreach (string t in Tabellen)
          {
            // For "Zimmerzuordnung: Tischnummer bigint, Zimmernummer bigint" this gives the table
            // Zimmerzuordnung and the column text after the colon.
            string tabelle = t.Substring(0, t.IndexOf(':'));
            string spalten = t.Substring(t.IndexOf(':') + 1).Trim();
            List<string> befehle = new List<string>();
            // Columns are split at commas and named by their first word, so " Tischname
            // varchar(30)" checks BelegteTische.Tischname; a type with a comma inside it would be
            // split as well.
            if (!vorhanden.Contains(tabelle))
              befehle.Add("CREATE TABLE " + tabelle + " (" + spalten + ")");
            else
              foreach (string spalte in spalten.Split(','))
                if (!vorhanden.Contains(tabelle + "." + spalte.Trim().Split(' ')[0]))
                  befehle.Add("ALTER TABLE " + tabelle + " ADD " + spalte.Trim());
            foreach (string befehl in befehle)
            {
              // An exception stops the remaining commands and is logged by the catch; commands
              // that already ran stay applied.
              new SqlCommand(befehl, con).ExecuteNonQuery();
              log.WriteLine(DateTime.Now + " " + befehl);
            }
          }
        }
        log.WriteLine(DateTime.Now + " Tischplan ist aktuell");
      }
      catch (Exception ex)
      {
        log.WriteLine(DateTime.Now + " Fehler: " + ex.Message);
      }
      // Written relative to the current folder, and only after all the work, so a failed update
      // still leaves its error line.
      File.AppendAllText("UpdateDB.log", log.ToString());
      if (anzeigen)
      {
        Text = "UpdateDB";
        Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, Text = log.ToString() });
        ShowDialog();
        // ShowDialog blocks until the window is closed; the form is disposed after that.
        Dispose();
      }
    }
  }
}
