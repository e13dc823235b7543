/*
 * Loads the lines of a per-device text file into memory and renders them into a WinForms ListView,
 * together with a running balance total. The constructor reads the file once. FillBelegteTische
 * then parses each pipe-separated line twice: once to sum balances over the whole list, and once
 * to build rows starting at a paging offset. IncreaseCounter and DecreaseCounter move that offset
 * in steps of 20. The line list, the offset and the total are shared state, so the constructor
 * must run before any fill, and TotalSaldo reflects the last fill call.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Text;
using AlmeDex;
using System.Drawing;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Management;


namespace AlmeDex
{
    class clsBelegteTischeDaten
    {
        string m_servername;
        string m_database;
        /// <summary>
        /// Index of the first line that FillBelegteTische turns into a row; the counter methods
        /// keep it between 0 and the last valid index.
        /// </summary>
        int counter;
        ListView m_lsv;
        List<string> orlist;
        /// <summary>
        /// Sum of the signed balances from the last FillBelegteTische call; each call resets it to
        /// zero before summing.
        /// </summary>
        double _totalSaldo = 0;
        /// <summary>
        /// Becomes true only when reading the file raised an IOException; any other failure is
        /// logged and leaves it false.
        /// </summary>
        public bool IoError;

        public double TotalSaldo
        {
            get { return _totalSaldo; }
            set { _totalSaldo = value; }
        }

        public List<string> Orlist
        {
            get { return orlist; }
            set { orlist = value; }
        }
        
        public ListView OrDispListView
        { 
            get{return m_lsv;} 
            set{ m_lsv = value;} 
        }

        bool usePsqlData = false;
        string tablename = "kagasql";

        public clsBelegteTischeDaten(PelrivexKasseDevice mkd)
        {
            IoError = false;
            StreamReader orReader = null;
            // The file name is the shared base path plus "or", the device's WS value and ".txt",
            // so each device reads its own file.
            string fillstr = clsVariablen.GetPath + @"or" + mkd.WS + ".txt";
            try
            {
                counter = 0;
                orlist = new List<string>();

            
                FileInfo orFinfo = new FileInfo(fillstr);

                // File.Exists is checked first because FileInfo.Length throws for a missing file;
                // a missing or empty file simply leaves orlist empty.
                if (File.Exists(fillstr) && orFinfo.Length > 0)
                {
                    // Lines are decoded with code page 1252, one list entry per line, blank lines
                    // included.
                    orReader = new StreamReader(fillstr, Encoding.GetEncoding(1252));

                    string orOneLine;
                        
                    while ((orOneLine = orReader.ReadLine()) != null)
                    {
                        orlist.Add(orOneLine);
                    }
                }

                IoError = false;
            }
            catch(IOException)
            {
                IoError = true;
            }
            catch (Exception exp)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(exp, "clsBelegteTischeDaten", exp.Message, "clsBelegteTischeDaten-Konstruktor"));
            }
            finally
            {
                // Closing in finally releases the file handle even when a read fails partway
                // through.
                if (orReader != null)
                { orReader.Close(); }
            }
        }

        /// <summary>
        /// Each line split on '|' gives: [0] key or "---", [1] amount in cents, [2] sign of the
        /// balance, [3] balance magnitude in cents, [4] name, [6] extra column text, and an
        /// optional [7] preferred name. With nurEigene true, only lines whose untrimmed field 0
        /// equals vglke are kept. Salden 1 keeps positive balances, 2 keeps negative ones, and any
        /// other value keeps all.
        /// </summary>
        public void FillBelegteTische(ListView lsv, PelrivexKasseDevice mkd, string vglke, bool nurEigene, int Salden, bool showke, bool sortRetr)
        {
            try
            {
                lsv.Items.Clear();

                _totalSaldo = 0;

                string zeile = string.Empty;
                int i = 0;
               
                // The first pass starts at index 0 and ignores the paging offset, so TotalSaldo is
                // the same whichever page is shown.
                while(i < orlist.Count)
                {
                    zeile = orlist[i];
                    if (!string.IsNullOrEmpty(zeile))
                    {
                        string[] split = zeile.Split(new char[] { '|' });

                        if (split[0] != vglke && nurEigene != false)
                        { i += 1; continue; }

                        decimal bonBetrag = (decimal)long.Parse(split[1].Trim()) / 100;
                        string saldo = String.Empty;
                        // Example: field 2 "-" and field 3 "1250" give dSaldo 12.5 and saldo
                        // "-12.50".
                        double dSaldo = (int.Parse(split[3].Trim()) / 100.0);
                        if (split[0].Trim() == "---")
                        { saldo = "---"; }
                        else
                        {
                            if (split[2].Trim() == "-")
                            { saldo = "-" + string.Format("{0:F}", dSaldo); }
                            else
                                saldo = "+" + string.Format("{0:F}", dSaldo);


                        }
                        // A "---" line contains neither sign, so it is dropped whenever Salden is
                        // 1 or 2; it is also never added to the total.
                        if (Salden == 1 && !saldo.Contains("+"))
                        { i += 1; continue; }
                        if (Salden == 2 && !saldo.Contains("-"))
                        { i += 1; continue; }

                        // The formatted string is parsed back under the same culture, so its sign
                        // prefix carries into the sum.
                        if (saldo != "---")
                            _totalSaldo += double.Parse(saldo);
                    }

                    i += 1;
                }



                // Sorting is switched off before rows are inserted, so the items keep file order
                // while they are added.
                lsv.Sorting = SortOrder.None;
                lsv.Sort();
                // The second pass starts at the paging offset and runs to the end of the list.
                i = counter;

                while (i < orlist.Count)
                {
                    zeile = orlist[i];
                    if (!string.IsNullOrEmpty(zeile))
                    {
                        string[] split = zeile.Split(new char[] { '|' });

                        if (split[0] != vglke && nurEigene != false)
                        { i += 1; continue; }


                        ListViewItem liitem;

                        // Field 7 is optional; when it is absent or blank, the row text falls back
                        // to the name in field 4.
                        if (split.Length > 7)
                        {
                            if (!string.IsNullOrEmpty(split[7].Trim()))
                            {
                                liitem = new ListViewItem(split[7].Trim());
                            }
                            else
                                liitem = new ListViewItem(split[4].Trim());
                        }
                        else
                            liitem = new ListViewItem(split[4].Trim());

                        decimal bonBetrag = (decimal)long.Parse(split[1].Trim()) / 100;

                        liitem.SubItems.Add(string.Format("{0:F}", bonBetrag));

                        string saldo = String.Empty;
                        double dSaldo = (int.Parse(split[3].Trim()) / 100.0);
                        if (split[0].Trim() == "---")
                        { saldo = "---"; }
                        else
                        {
                            if (split[2].Trim() == "-")
                            {
                                saldo = "-" + string.Format("{0:F}", dSaldo);
                                // Row colour follows the sign: red for negative, green for
                                // positive; "---" rows keep the default colour.
                                liitem.ForeColor = Color.Red;
                            }
                            else
                            {
                                saldo = "+" + string.Format("{0:F}", dSaldo);
                                liitem.ForeColor = Color.Green;
                            }
                        }
                        if (Salden == 1 && !saldo.Contains("+"))
                        { i += 1; continue; }
                        if (Salden == 2 && !saldo.Contains("-"))
                        { i += 1; continue; }
                        
                        liitem.SubItems.Add(saldo);

                        // Sub-items end up in column order: name, amount, balance, field 6, and
                        // then field 0 when showke is true.
                        liitem.SubItems.Add(split[6].Trim());

                        // Wenn true, dann werden extra Keinnten gezeigt, sielt in anderen Masken
                        if (showke == true)
                        { liitem.SubItems.Add(split[0].Trim()); }

                        // Tag holds the trimmed key, so the key of a selected row stays readable
                        // even when its column is hidden.
                        liitem.Tag = split[0].Trim();
                        lsv.Items.Add(liitem);
                    }

                    i += 1;
                }
                 
                // Columns 0 through 4 are indexed directly, so the ListView must already have at
                // least five columns. With fewer, the exception lands in the catch and the list is
                // emptied.
                lsv.Columns[0].TextAlign = HorizontalAlignment.Left;
                lsv.Columns[1].TextAlign = HorizontalAlignment.Center;
                lsv.Columns[2].TextAlign = HorizontalAlignment.Center;
                lsv.Columns[3].TextAlign = HorizontalAlignment.Left;
                lsv.Columns[0].Text = "Tischname oder Zimmer";
                lsv.Columns[1].Text = "Tisch/Konto";
                lsv.Columns[2].Text = "Betrag";

                if (showke == true)
                {
                    lsv.Columns[3].Text = "Eröffnet von Bediener";
                    lsv.Columns[4].Text = "Bd";
                }
                else
                {
                    lsv.Columns[4].Text = string.Empty;
                    lsv.Columns[3].Text = string.Empty;
                }


                lsv.Columns[0].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[2].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);

                if (showke == true)
                {
                    lsv.Columns[3].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                    lsv.Columns[4].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                }
                else
                {
                    // Zero width hides columns 3 and 4 when showke is false, although column 3
                    // still holds the field 6 text.
                    lsv.Columns[3].Width = 0;
                    lsv.Columns[4].Width = 0;
                }


                if (sortRetr == true)
                {
                    lsv.Sorting = SortOrder.Ascending;
                    lsv.Sort();
                }
                else
                {
                    lsv.Sorting = SortOrder.None;
                    lsv.Sort();
                }

                // Stores the filled control so OrDispListView returns the view from the last fill;
                // the catch does the same on failure.
                m_lsv = lsv;
                  
            }
            catch (Exception exp)
            {
                // On any parse or layout failure, the error is logged and the view is emptied,
                // while _totalSaldo may already hold a partial sum.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(exp, "FillBelegteTische", exp.Message, "clsBelegteTischeDaten-Konstruktor"));
                m_lsv = lsv;
                m_lsv.Items.Clear();
            }
        }

        /// <summary>
        /// Advances by 20 only if the new offset is still a valid index. Example with 45 lines: 0,
        /// 20, 40, then 60 is rejected and the offset stays at 40. With exactly 40 lines, it stops
        /// at 20.
        /// </summary>
        public void IncreaseCounter()
        {
            int lastcount = counter;            
            counter += 20;
            if (!(counter < orlist.Count)) { counter = lastcount; }
        }

        public void DecreaseCounter()
        {
            // Steps back by 20 and clamps at 0, so an offset of 15 becomes 0 rather than -5.
            counter -= 20;
            if (counter < 0)
            { counter = 0; }
        }
        
    }
}
