/*
 * Loads a two-column list for one workstation into a ListView. FillLagerListView titles and sizes
 * the columns, replaces all items with rows read from a text file, selects the first row and
 * returns the same ListView, which it also keeps in LagerDispListView.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace AlmeDex
{
    public class clsLagerDisplayDaten
    {
        private ListView m_lsv;
        public ListView LagerDispListView
        {
            get { return m_lsv; }
            set { m_lsv = value; }
        }

        public clsLagerDisplayDaten()
        {
        }

        public ListView FillLagerListView(ListView lsv, string ws)
        {
            StreamReader sr = null;
            // These column accesses are outside the try, so a ListView with fewer than two columns
            // throws to the caller.
            lsv.Columns[0].Text = "Lagernummer";
            lsv.Columns[1].Text = "Lagerbez.";
            lsv.Columns[0].Width = 100;
            lsv.Columns[1].Width = 150;

            m_lsv = lsv;
            m_lsv.Items.Clear();

            try
            {
                // The path is GetPath followed by "LAG", the workstation and ".txt", so ws "03"
                // reads LAG03.txt. A missing file or a line without a second field is logged and
                // leaves the rows read so far.
                sr = new StreamReader(clsVariablen.GetPath + "LAG" + ws + ".txt");
                string datenzeile = string.Empty;

                while ((datenzeile = sr.ReadLine()) != null)
                {
                    if (!string.IsNullOrEmpty(datenzeile))
                    {
                        string[] Element = datenzeile.Split('|');
                        ListViewItem LagerItem = new ListViewItem(Element[0].Trim());

                        LagerItem.SubItems.Add(Element[1].Trim());
                        m_lsv.Items.Add(LagerItem);
                    }
                }
                m_lsv.Focus();
                // Needs at least one row. The sizing below then replaces the fixed widths, fitting
                // column 0 to its header and column 1 to its longest entry.
                m_lsv.TopItem.Selected = true;
                lsv.Columns[0].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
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
