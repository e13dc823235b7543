/*
 * The constructor fills a ListView from pipe-separated text lines. Each non-empty line becomes one
 * row: its first four fields are trimmed into the first four cells, and its fifth field becomes
 * "J" when it is "1" and "N" otherwise.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace AlmeDex
{
    class clsKedispDaten
    {
        private ListView m_lsv;
        private List<string> m_datenliste;
        public ListView KeDispListView
        {
            get { return m_lsv; }
            set { m_lsv = value; }
        }

        public clsKedispDaten(ListView lsv, List<string> datenliste)
        {
            try
            {
                m_lsv = lsv;
                m_datenliste = datenliste;

                foreach (string datenzeile in datenliste)
                {
                    if (!string.IsNullOrEmpty(datenzeile))
                    {
                        // For example, "A | B | C | D | 1" gives the row A, B, C, D, J. A line
                        // with fewer than five fields throws; the catch logs it, rows added so far
                        // stay, and later lines are skipped.
                        string[] Element = datenzeile.Split('|');

                        ListViewItem lsvItem = new ListViewItem(Element[0].Trim());

                        lsvItem.SubItems.Add(Element[1].Trim());
                        lsvItem.SubItems.Add(Element[2].Trim());
                        lsvItem.SubItems.Add(Element[3].Trim());
                        if (Element[4].Trim() == "1")
                            lsvItem.SubItems.Add("J");
                        else
                            lsvItem.SubItems.Add("N");
                        lsv.Items.Add(lsvItem);
                    }
                }                
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex,
                "clsKedispDaten", ex.Message, "clsKedispDaten-Konstruktor"));                
            }            
        }
    }
}
