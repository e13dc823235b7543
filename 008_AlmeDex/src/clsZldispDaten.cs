/*
 * Turns a list of pipe-separated booking lines into ListView rows. The constructor keeps the list,
 * and FillZlListView clears the given ListView, adds one row per non-empty line and returns it.
 * Each row shows the first two fields and a signed amount coloured by its direction.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

namespace AlmeDex
{
    public class clsZldispDaten
    {
        private ListView m_lsv;
        private List<string> m_datenliste;
        public ListView ZlDispListView
        {
            get { return m_lsv; }
            set { m_lsv = value; }
        }

        public clsZldispDaten(List<string> datenliste)
        {
            m_datenliste = datenliste;
        }

        public ListView FillZlListView(ListView lsv)
        {
            m_lsv = lsv;
            m_lsv.Items.Clear();

            try
            {
                string Buchung = string.Empty;
                foreach (string datenzeile in m_datenliste)
                {
                    if (!string.IsNullOrEmpty(datenzeile))
                    {
                        string[] Element = datenzeile.Split('|');

                        ListViewItem lvZldispItem = new ListViewItem(Element[0].Trim());
                        lvZldispItem.SubItems.Add(Element[1].Trim());
                        // Field 3 is an integer in hundredths, so "1999" becomes 19.99. It is
                        // parsed before the "---" check, so "---" lines also need a number there.
                        double betrag = int.Parse(Element[3].Trim()) / 100.0;
                        if (Element[0].Trim() == "---")
                            Buchung = "---";
                        else
                        {
                            // A "-" in field 2 gives "-19.99" in red, and anything else gives
                            // "+19.99" in green, using the current culture's default F format. A
                            // "---" row shows "---" in the default colour.
                            if (Element[2].Trim() == "-")
                            {
                                Buchung = "-" + string.Format("{0:F}", betrag);
                                lvZldispItem.ForeColor = Color.Red;
                            }
                            else
                            {
                                Buchung = "+" + string.Format("{0:F}", betrag);
                                lvZldispItem.ForeColor = Color.Green;
                            }
                        }

                        lvZldispItem.SubItems.Add(Buchung);

                        m_lsv.Items.Add(lvZldispItem);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex,
                "FillZlListView", ex.Message, "clsZldispDaten-Konstruktor"));
                // Rows added before the failing line stay in the list.
                return m_lsv;
            }
            return m_lsv;
        }
    }
}
