/*
 * Loads a three-column list for one workstation from a text file. FillZaListView titles and sizes
 * the columns, replaces all items with one row per non-empty pipe-separated line, selects the
 * first row and returns the same ListView, which it also keeps in ZaDispListView.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;

namespace AlmeDex
{
    public class clsZaDisplayDaten
    {
        private ListView m_lsv;
        public ListView ZaDispListView
        {
            get { return m_lsv; }
            set { m_lsv = value; }
        }

        public clsZaDisplayDaten()
        {
        }

        public ListView FillZaListView(ListView lsv, string ws)
        {
            StreamReader sr = null;
            lsv.Columns[0].Text = "Za-Kurz";
            lsv.Columns[1].Text = "Bezeichnung";
            lsv.Columns[2].Text = "Betrag";
            lsv.Columns[0].Width = 100;
            lsv.Columns[1].Width = 150;
            lsv.Columns[2].Width = 100;

            m_lsv = lsv;
            m_lsv.Items.Clear();


            try
            {
                // Reads "ZA" plus the workstation plus ".txt" under GetPath as Windows-1252 text,
                // so accented characters decode with that code page.
                sr = new StreamReader(clsVariablen.GetPath + "ZA" + ws + ".txt", System.Text.Encoding.GetEncoding(1252));
                string datenzeile = string.Empty;

                while ((datenzeile = sr.ReadLine()) != null)
                {
                    if (!string.IsNullOrEmpty(datenzeile))
                    {
                        string[] Element = datenzeile.Split('|');
                        ListViewItem iZaDispItem = new ListViewItem(Element[0].Trim());
                        iZaDispItem.SubItems.Add(Element[1].Trim());

                        // The third field is in hundredths: "1250" becomes 12.5 and is shown
                        // through FormatDouble2, while "0" leaves the amount cell empty. A line
                        // with fewer than three fields, or a value double.Parse rejects, is logged
                        // by the catch and stops reading.
                        if (!string.IsNullOrEmpty(Element[2]))
                        {
                            double betrag = double.Parse(Element[2].Trim()) / 100;
                            if (betrag != 0)
                                iZaDispItem.SubItems.Add(clsHelpFunc.FormatDouble2(betrag));
                        }

                        m_lsv.Items.Add(iZaDispItem);
                    }
                }
                m_lsv.Focus();
                m_lsv.TopItem.Selected = true;
                // These calls replace the fixed widths set above with widths fitted to each
                // header.
                lsv.Columns[0].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[2].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex,
                "FillLagerListView", ex.Message, "clsLagerdispDaten-Konstruktor"));
                return m_lsv;
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
            return m_lsv;
        }
    }
}
