/*
 * Builds and refreshes the touch grid of article buttons on the booking form and turns button
 * presses into booking or paging requests. DisplayArtikelNeu lays out one category page from
 * clsVariablen.tabArtikel, sizes the buttons by how many articles there are, and splits names at
 * stored break positions. It caches each built panel in clsVariablen.hashArtikelPanel, keyed by
 * category with "2" appended for the second page, and a later call for the same key only rewrites
 * the price lines from _MKD.KasseDaten.Daten2. DisplayFixeBeilagenArtikel fills the same panel
 * from pipe-separated strings without caching. Clicks are only queued in _clickBuffer;
 * tmClickBuffer_Tick handles them one per tick while no busy flag is set, and ArtikelButtonClicked
 * either requests prices for a page change or writes a booking using the quantity from the input
 * box.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;


namespace AlmeDex
{
    public partial class DboxBonieren : Form
    {
        /// <summary>
        /// Shows one page of a category's articles in pnArtikel. When nextsite is false it shows
        /// the first page, with up to 71 articles followed by a "--&gt;&gt;" button. When nextsite
        /// is true it continues after lastIndex and ends with a "&lt;&lt;--" button. On a cache hit
        /// the stored panel is reused and only its price lines change. Otherwise a new panel is
        /// built, cached and swapped in. Exceptions are logged and not rethrown.
        /// </summary>
        private void DisplayArtikelNeu(string sparte, bool nextsite)
        {
            // aktSparte is read again by ArtikelButtonClicked, which uses it to request prices for
            // the right category when a paging button is pressed.
            aktSparte = sparte;
            // The second page is cached under its own key, so both pages of one category can be
            // held in the cache side by side.
            string searchSparte = sparte;
            if (nextsite == true)
                searchSparte = sparte + "2";
            int x = 0;
            int y = 0;
            // Default button size, which stays in effect for 25 articles or fewer; the tiers below
            // shrink it as the count grows.
            int w = 105;
            int h = 113;
            // Article type filter for the tabArtikel query: "V" normally and "E" when tiFassung is
            // set.
            string vkart = "V";
            if (tiFassung)
            {
                vkart = "E";
            }
            int i = 0;
            int anz = 0;
            int nextitems = 0;
            int nextsiteindex = 0;
            bool isfinished = false;
            // The scaled size is truncated to a whole point, e.g. scaleFont 1.3 gives 15.6 and
            // then 15.
            Font font = new Font("Sans Serif", (float)(int)(12 * scaleFont), FontStyle.Bold);
            // A row wraps once its column counter i passes y_max, so each row holds y_max + 1
            // buttons; the value 4 means five columns.
            int y_max = 4;
            Color color = Color.LightYellow;

            try
            {
                // Prices arrive as one '|'-separated string whose positions follow button order:
                // entries 0 to 70 belong to the first page and entries from 71 on to the second.
                // Each entry is read with double.Parse, so a non-numeric entry throws and ends the
                // call in the catch block.
                string[] preise = _MKD.KasseDaten.Daten2.Split('|');
                // The cache is rebuilt from scratch when it does not exist yet or when
                // clsVariablen.isArtikelChanged is set. The flag is cleared here, so later calls
                // reuse the new cache.
                if (clsVariablen.hashArtikelPanel == null ||clsVariablen.isArtikelChanged == true)
                {
                    clsVariablen.isArtikelChanged = false;
                    clsVariablen.hashArtikelPanel = new Hashtable();
                    clsVariablen.hashArtikelPanel.Add("PNNULL", new Panel());
                }
                // Cache hit: the stored panel is swapped in and only the price line of each button
                // is refreshed.
                if (clsVariablen.hashArtikelPanel.Contains(searchSparte) == true)
                {
                    string tmpstr = string.Empty;
                    // The current panel is detached from the form before pnArtikel is pointed at
                    // the cached panel, which is attached further down.
                    Controls.Remove(this.pnArtikel);
                   
                    pnArtikel = (Panel)clsVariablen.hashArtikelPanel[searchSparte];
                    // This is the price position where the page starts; 71 for the second page
                    // matches the 71 articles shown on the first page. js advances once for every
                    // SBButton in the panel, spacers and arrow buttons included, so it stays in
                    // step with how nextsiteindex advanced when the panel was built.
                    int js = nextsite == true ? 71 : 0;
                    foreach(Control ctb in pnArtikel.Controls)
                    {
                        tmpstr = string.Empty;
                        if (ctb is Sysbytes.ControlLibrary.SBButton)
                        {
                            Sysbytes.ControlLibrary.SBButton tmpctb = (Sysbytes.ControlLibrary.SBButton)ctb;
                            if (js < preise.Length)
                            {
                                // A zero or negative price leaves the price line empty.
                                if (double.Parse(preise[js]) > 0)
                                    tmpstr = clsHelpFunc.GetFormatedDouble2(preise[js]);
                                else
                                    tmpstr = string.Empty;
                                js++;
                            }
                            // Tag2 holds the label without the price, set when the button was
                            // built, so the text can be rebuilt as the label, a newline and the
                            // new price.
                            if (tmpctb.Tag2 != null)
                            {
                                // The arrow buttons are marked with Tag2 "####" and keep their
                                // fixed text. Blank spacers keep their empty text.
                                if(tmpctb.Tag2.ToString() != "####" && ctb.Text != string.Empty)
                                ctb.Text = tmpctb.Tag2.ToString() + Environment.NewLine + tmpstr;
                            }
                        }
                    }

                    Controls.Add(this.pnArtikel);
                    pnArtikel.Visible = true;
                    // The first page restores lastIndex from its last item so the "-->>" query
                    // continues in this category.
                    if (nextsite == false)
                    {
                        // This repeats the first-page query. The 71st row, or the last row if
                        // there are fewer, is the last article that page shows. For example, 100
                        // rows give row 70 and 30 rows give row 29.
                        DataRow[] cachedRows = clsVariablen.tabArtikel.Select("art LIKE '" + vkart + "' AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'");
                        if (cachedRows.Length > 0)
                            lastIndex = int.Parse(cachedRows[Math.Min(cachedRows.Length, 71) - 1]["index"].ToString());
                    }
                    // A cache hit ends here, and the layout is not rebuilt.
                    return;
                }
                // Cache miss: a new panel is built in the place and size of the current one and
                // kept hidden until the layout is finished.
                Panel pnArt = new Panel();
                pnArt.Location = pnArtikel.Location;
                pnArt.Size = pnArtikel.Size;
                pnArt.Visible = false;
                pnArtikel.Visible = false;
                Controls.Add(pnArt);
                foreach (Control ctb in pnArt.Controls)
                {
                    pnArt.Controls.Remove(ctb);
                }
                pnArt.Controls.Clear();
                

                // In each condition below, both branches run the same query. The second page
                // selects only rows whose index is above lastIndex, and the first page sets
                // lastIndex to the last article it showed, so the first page has to be built
                // before its "-->>" button is used.
                DataRow[] rows;
                // Single quotes in the category are doubled so that it stays one string literal in
                // the DataTable filter expression; null is treated as an empty string.
                string filterSparte = (sparte ?? string.Empty).Replace("'", "''");
                if (nextsite == true)
                {
                    if (_MKD.KasseDaten.IsEkistVk == true && tiFassung == false)
                        rows = clsVariablen.tabArtikel.Select("art LIKE '" + vkart + "' AND sparte LIKE '" + filterSparte + "' AND index > " + lastIndex.ToString ());
                    else
                        rows = clsVariablen.tabArtikel.Select("art LIKE '" + vkart + "' AND sparte LIKE '" + filterSparte + "' AND index > " + lastIndex.ToString ());
                    // Prices for the second page start at position 71 of the price list, matching
                    // the refresh path above.
                    nextsiteindex = 71;
                }
                else
                {
                    if (_MKD.KasseDaten.IsEkistVk == true && tiFassung == false)
                        rows = clsVariablen.tabArtikel.Select("art LIKE '" + vkart + "' AND sparte LIKE '" + filterSparte + "'" );
                     else
                        rows = clsVariablen.tabArtikel.Select("art LIKE '" + vkart + "' AND sparte LIKE '" + filterSparte + "'");
                }
                anz = rows.GetLength(0);

                double schrift9 = 9;
                double schrift10 = 10;
                double schrift11 = 11;

                // The extra count reserves a slot for the "<<--" button.
                if (nextsite == true)
                    anz = anz + 1;
                // Size tiers by count, given as width x height: over 56 gives 65x64 in eight
                // columns, 50 to 56 gives 75x71 in seven, 37 to 49 gives 75x82 in seven, 26 to 36
                // gives 88x96 in six, and 25 or fewer keeps 105x113 in five. For example, 40
                // articles give 75x82 buttons, seven per row, in six rows.
                if (anz > 56 || nextsite == true)
                {
                    h = 64;
                    w = 65;
                    y_max = 7;
                    font = new Font("Sans Serif", (float)(int)(schrift9 * scaleFont), FontStyle.Regular);
                }
                if (anz > 36 && anz <= 49)
                {
                    h = 82;
                    w = 75;
                    y_max = 6;
                    font = new Font("Sans Serif", (float)(int)(schrift10 * scaleFont), FontStyle.Bold);
                }
                if (anz > 25 && anz <= 36)
                {
                    h = 96;
                    w = 88;
                    y_max = 5;
                    font = new Font("Sans Serif", (float)(int)(schrift11 * scaleFont), FontStyle.Bold);
                }
                if (anz > 49 && anz <= 56)
                {
                    h = 71;
                    w = 75;
                    y_max = 6;
                    font = new Font("Sans Serif", (float)(int)(schrift10 * scaleFont), FontStyle.Bold);

                }
                // This is applied last, so a second page always gets the smallest size, with a
                // bold font instead of the regular one set above.
                if (nextsite)
                {
                    h = 64;
                    w = 65;
                    y_max = 7;
                    font = new Font("Sans Serif", (float)(int)(schrift9 * scaleFont), FontStyle.Bold);
                }
                // In full-screen mode the sizes are scaled after the tier is chosen, and the int
                // cast drops any fractions.
                if (_MKD.KasseDaten.Vollbild)
                {
                    h = (int) (h * scaleY);
                    w = (int) (w * scaleX);
                }
                 foreach (DataRow drow in rows)
                {
                    // The wrap happens before a button is placed. A new row moves down by exactly
                    // one button height, while columns are spaced by w + 1 pixels.
                    if (i > y_max)
                    {
                        y = y + h;
                        x = 0;
                        i = 0;
                    }
                    Sysbytes.ControlLibrary.SBButton btn = new Sysbytes.ControlLibrary.SBButton();

                    btn.RoundedCorners = false;
                    btn.ShowFocusCue = false;

                    // nextitems counts the buttons placed so far. The 72nd row of the query
                    // becomes the "-->>" button instead of an article, so a page shows at most 71
                    // articles. The colour code of that row is still applied further down and
                    // replaces the colours set here.
                    if (nextitems > 70)
                    {
                        btn.Location = new Point(x, y);
                        btn.Text = "-->>";
                        btn.Tag2 = "####";
                        // ArtikelButtonClicked checks the Tag values "NEXTSITE" and "PREVIOUSSITE"
                        // to tell paging buttons apart from articles.
                        btn.Tag = "NEXTSITE";
                        btn.Height = h;
                        btn.Width = w;
                        btn.Font = font;
                        btn.BackColor = Color.Red;
                        // isfinished stops the loop right after this button has been added.
                        isfinished = true;
                    }
                    else
                    {
                        string tmpstr = string.Empty;
                        // With tiFassung set, the unit column fills the last line instead of a
                        // price.
                        if (tiFassung == true)
                        {
                            tmpstr = drow["einheit"].ToString();
                        }
                        else
                        {
                            // The price is looked up by position in the list, not by article
                            // number, so it belongs to whichever article takes that position.
                            if (double.Parse(preise[nextsiteindex]) > 0)
                                tmpstr = clsHelpFunc.GetFormatedDouble2(preise[nextsiteindex]);
                        }
                        btn.Location = new Point(x, y);
                        int tbreak1 = 0;
                        int tbreak2 = 0;
                        string t1 = drow["arbez"].ToString();
                        // arzeile2 and arzeile3 are 1-based positions in arbez where the second
                        // and third label lines start, and 0 means no break. A position beyond the
                        // length of the name is dropped.
                        tbreak1 = int.Parse(drow["arzeile2"].ToString());
                        tbreak2 = int.Parse(drow["arzeile3"].ToString());
                        if (t1.Length < tbreak1)
                            tbreak1 = 0;
                        if (t1.Length < tbreak2)
                            tbreak2 = 0;
                        // A second break without a first, or one that does not come after the
                        // first, is dropped. For example, 0 and 8 become 0 and 0, and 12 and 5
                        // become 12 and 0.
                        if ((tbreak1 == 0 && tbreak2 > 0) || tbreak2 <= tbreak1)
                        {
                            tbreak2 = 0;
                        }
                        if (tbreak1 == 0 && tbreak2 == 0)
                        {
                            // Tag2 keeps the label without the price line, and the cached-panel
                            // refresh rebuilds Text from it.
                            btn.Tag2 = drow["arbez"].ToString().Trim();
                            btn.Text = drow["arbez"].ToString().Trim() + Environment.NewLine + tmpstr;
                        }
                        else
                        {
                            if (tbreak1 > 0 && tbreak2 == 0)
                            {
                                // Two lines, split at the 1-based position tbreak1. For example,
                                // "Kaffee Creme" with 8 gives "Kaffee" and "Creme".
                                btn.Tag2 = drow["arbez"].ToString().Substring(0, tbreak1 - 1).Trim() + Environment.NewLine + drow["arbez"].ToString().Substring(tbreak1 - 1).Trim() ;
                                btn.Text = drow["arbez"].ToString().Substring(0, tbreak1 - 1).Trim() + Environment.NewLine + drow["arbez"].ToString().Substring(tbreak1 - 1).Trim() + Environment.NewLine + tmpstr;
                            }
                            else
                            {
                                // Three lines: the text before the first break, the text between
                                // the breaks, and the text from the second break on. For example,
                                // "Schnitzel Wiener Art" with breaks 11 and 18 gives "Schnitzel",
                                // "Wiener" and "Art".
                                int tip = (tbreak2 - tbreak1);
                                string tStr1 = drow["arbez"].ToString().Substring(0, tbreak1 - 1).Trim();
                                string tStr2 = drow["arbez"].ToString().Substring(tbreak1 - 1, tip).Trim();
                                string tStr3 = drow["arbez"].ToString().Substring(tbreak2 - 1).Trim();

                                btn.Tag2 = tStr1.Trim() + Environment.NewLine + tStr2.Trim() + Environment.NewLine + tStr3.Trim();
                                btn.Text = tStr1.Trim() + Environment.NewLine + tStr2.Trim() + Environment.NewLine + tStr3.Trim() + Environment.NewLine + tmpstr;
                            }
                        }
                        // The article number in Tag is what a press books; ArtikelButtonClicked
                        // pads it with zeros to 13 characters.
                        btn.Tag = drow["arnr"].ToString();
                        btn.Height = h;
                        btn.Width = w;
                        btn.Font = font;
                        btn.BackColor = Color.Cyan;

                        // After the loop, lastIndex holds the index of the last article placed,
                        // and the next page's query starts from there.
                        lastIndex = int.Parse(drow["index"].ToString());
                    }
                    // farbe is parsed for every row, so a non-numeric colour value throws into the
                    // catch block. Code 0 marks a spacer: its text is blanked, its colours come
                    // from the 0 case of GetColors, and it gets no event handlers, so pressing it
                    // does nothing.
                    int farbe = int.Parse(drow["farbe"].ToString());
                    if(farbe == 0)
                        btn.Text = string.Empty;
                    btn.BackColor = GetColors(farbe).BackColor;
                    btn.ForeColor = GetColors(farbe).ForeColor;
                    
                    btn.DefaultStyle.BackColor1 = GetColors(farbe).BackColor;
                    btn.DefaultStyle.BackColor2 = GetColors(farbe).BackColor;
                    btn.DefaultStyle.GlowColor = GetColors(farbe).BackColor;  
                    btn.DefaultStyle.HightLightOpacity1 = 200;
                    btn.DefaultStyle.HightLightOpacity2 = 0;
                    btn.DefaultStyle.TextColor = GetColors(farbe).ForeColor;
                    btn.DefaultStyle.Font = font;
                    // The hover style is set to the default style, so pointing at a button does
                    // not change its look.
                    btn.MouseOverStyle = btn.DefaultStyle;
                    

                    if (farbe != 0)
                    {
                        // Single and double clicks only queue the button; the booking happens
                        // later in tmClickBuffer_Tick.
                        btn.Click += new EventHandler(bArtikel_Click);
                        btn.DoubleClick += new EventHandler(bArtikel_DoubleClick);
                        btn.MouseDown += new MouseEventHandler(bArtikel_MouseDown);
                        btn.MouseUp += new MouseEventHandler(bArtikel_MouseUp);
                        btn.MouseLeave += new EventHandler(bArtikel_MouseLeave);
                    }
                    x = x + w + 1;
                    i = i + 1;
                    nextitems = nextitems + 1;
                    // nextsiteindex advances with every button, spacers included, so the price
                    // position stays in step with the button order.
                    nextsiteindex = nextsiteindex + 1;

                    pnArt.Controls.Add(btn);

                    if (isfinished == true)
                    {
                        break;
                    }
                }
                // The back button takes the slot reserved by anz + 1 after the last article. Only
                // Click is wired, which is enough to queue the button.
                if (nextsite == true)
                {
                    if (i > y_max)
                    {
                        y = y + h;
                        x = 0;
                        i = 0;
                    }
                    Sysbytes.ControlLibrary.SBButton btn = new Sysbytes.ControlLibrary.SBButton();

                    btn.Location = new Point(x, y);
                    btn.Text = "<<--";
                    btn.Tag2 = "####";
                    btn.Tag = "PREVIOUSSITE";
                    btn.Height = h;
                    btn.Width = w;
                    btn.Font = font;
                    btn.BackColor = Color.Red;
                    btn.Click += new EventHandler(this.bArtikel_Click);
                    isfinished = true;
                    pnArt.Controls.Add(btn);
                }
               
                // The newly built panel is cached under searchSparte and replaces pnArtikel on the
                // form.
                if (clsVariablen.hashArtikelPanel.Contains(searchSparte) == false)
                {
                    Controls.Remove(this.pnArtikel);
                    clsVariablen.hashArtikelPanel.Add(searchSparte, pnArt);
                    pnArtikel = pnArt;
                    int ia = pnArt.Controls.Count;
                    Controls.Add(this.pnArtikel);
                    pnArtikel.Visible = true;
                   
                }
                else
                {
                    // If the key is already in the cache, the stored panel is shown and the one
                    // just built is not used.
                    Controls.Remove(this.pnArtikel);
                    pnArtikel = (Panel)clsVariablen.hashArtikelPanel[searchSparte];
                    pnArtikel.Visible = true;
                    Controls.Add(this.pnArtikel);
                    int ia = pnArtikel.Controls.Count;
                    return;
                }
                
                pnArtikel.Visible = true;

                
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DisplayArtikel", ex.Message, "DboxBonieren"));
          
            }
        }
        /// <summary>
        /// Fills pnArtikel directly with side-dish buttons from ldata, with no category cache and
        /// no paging; the buttons keep the default size and five columns. Each entry is a
        /// '|'-separated string: field 0 is the article number put in Tag and fields 1 and 2 are
        /// label lines. With more than four fields, field 3 is an optional third line and field 4
        /// the price; otherwise field 3 is the price. For example, "17|A|B|0" gives the label lines
        /// "A" and "B" with no price.
        /// </summary>
        private void DisplayFixeBeilagenArtikel(List<string> ldata)
        {
            int x = 0;
            int y = 0;
            int w = 105;
            int h = 113;
            if (_MKD.KasseDaten.Vollbild)
            {
                h = (int) (h * scaleY);
                w = (int) (w * scaleX);
            }

            int i = 0;
            int nextitems = 0;
            int nextsiteindex = 1;
            bool isfinished = false;
            Font font = new Font("Sans Serif", (float)(int)(11 * scaleFont), FontStyle.Bold);
            int y_max = 4;
            Color color = Color.LightYellow;

            try
            {
                pnArtikel.Controls.Clear();
                foreach (string s in ldata)
                {
                    bool hasTxt = false;
                    string [] tArr = s.Split('|');
                    // An entry with fewer than four fields throws when field 3 is read, and the
                    // exception is logged, leaving only the buttons added so far.
                    if (tArr.Length > 4)
                        hasTxt = true;
                    if (i > y_max)
                    {
                        y = y + h;
                        x = 0;
                        i = 0;
                    }
                    Sysbytes.ControlLibrary.SBButton btn = new Sysbytes.ControlLibrary.SBButton();
                   
                    string tmpstr = string.Empty;
                    if (hasTxt)
                    {
                        // double.Parse throws on a non-numeric price field, which ends the whole
                        // loop in the catch block.
                        if (double.Parse(tArr[4]) > 0)
                            tmpstr = clsHelpFunc.GetFormatedDouble2(tArr[4].Trim());
                        
                        btn.Location = new Point(x, y);

                        // An empty third line is left out, so the price sits directly under the
                        // second line.
                        if (string.IsNullOrEmpty(tArr[3].Trim()))
                            btn.Text = tArr[1].Trim() +  System.Environment.NewLine + tArr[2].Trim() + Environment.NewLine + tmpstr;
                        else
                            btn.Text = tArr[1].Trim() + System.Environment.NewLine + tArr[2].Trim() + Environment.NewLine + tArr[3].Trim() + Environment.NewLine + tmpstr;
                        btn.Tag = tArr[0];
                        btn.Height = h;
                        btn.Width = w;
                        btn.Font = font;
                    }
                    else
                    {
                        if (double.Parse(tArr[3]) > 0)
                            tmpstr = clsHelpFunc.GetFormatedDouble2(tArr[3].Trim());
                        
                        btn.Location = new Point(x, y);
                        btn.Text = tArr[1].Trim() +  System.Environment.NewLine + tArr[2].Trim() + Environment.NewLine + tmpstr;
                        btn.Tag = tArr[0];
                        btn.Height = h;
                        btn.Width = w;
                        btn.Font = font;
                    }
               
                    // Side-dish buttons use one fixed colour instead of a colour code per article:
                    // Cyan with hard colours and PaleTurquoise otherwise.
                    Color bc = Color.Cyan;
                    if (!_MKD.KasseDaten.UseHardColor)
                        bc = Color.PaleTurquoise;
                    btn.BackColor = bc;
                    btn.BackColor = bc;
                    
                    btn.DefaultStyle.BackColor1 = bc;
                    btn.DefaultStyle.BackColor2 = bc;
                    btn.DefaultStyle.GlowColor = bc;  
                    btn.DefaultStyle.HightLightOpacity1 = 200;
                      btn.DefaultStyle.HightLightOpacity2 = 0;
                    btn.DefaultStyle.Font = font;
                    btn.MouseOverStyle = btn.DefaultStyle;
                     

                    
                        // Every side-dish button gets these handlers, but none gets a DoubleClick
                        // handler.
                        btn.Click += new EventHandler(bArtikel_Click);
                        btn.MouseDown += new MouseEventHandler(bArtikel_MouseDown);
                        btn.MouseUp += new MouseEventHandler(bArtikel_MouseUp);
                        btn.MouseLeave += new EventHandler(bArtikel_MouseLeave);

                    
                    x = x + w + 1;
                    i = i + 1;
                    nextitems = nextitems + 1;
                    nextsiteindex = nextsiteindex + 1;

                    pnArtikel.Controls.Add(btn);

                    if (isfinished == true)
                    {
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DisplayFixeBeilagenArtikel", ex.Message, "DboxBonieren"));
           }
        }

        /// <summary>
        /// Hard palette, used when UseHardColor is set. Codes 1 to 21 each return a fixed pair and
        /// any other code returns the default pair. Codes 10 to 15 return the same pairs as codes 1
        /// to 6.
        /// </summary>
        private KassePelrivexFarben GetColor(int farbe)
        {
           
            switch (farbe)
            {
                case 1:
                    return new KassePelrivexFarben(Color.White, Color.DarkBlue); 
                case 2:
                    return new KassePelrivexFarben(Color.White, Color.DarkCyan); 
                case 3:
                    return new KassePelrivexFarben(Color.White, Color.Gray); 
                case 4:
                    return new KassePelrivexFarben(Color.White, Color.DarkGreen);
                case 5:
                    return new KassePelrivexFarben(Color.White, Color.DarkMagenta); 
                case 6:
                    return new KassePelrivexFarben(Color.White, Color.DarkRed); 
                case 7:
                    return new KassePelrivexFarben(Color.Black, Color.Yellow);
               case 8:
                    return new KassePelrivexFarben(Color.White, Color.Black);
                case 9:
                    return new KassePelrivexFarben(Color.Black, Color.Peru);
                case 10:
                    return new KassePelrivexFarben(Color.White, Color.DarkBlue);
                case 11:
                    return new KassePelrivexFarben(Color.White, Color.DarkCyan);
                case 12:
                    return new KassePelrivexFarben(Color.White, Color.Gray);
                case 13:
                    return new KassePelrivexFarben(Color.White, Color.DarkGreen);
                case 14:
                    return new KassePelrivexFarben(Color.White, Color.DarkMagenta);
                case 15:
                    return new KassePelrivexFarben(Color.White, Color.DarkRed);
                case 16:
                    return new KassePelrivexFarben(Color.White, Color.Blue); 
                case 17:
                    return new KassePelrivexFarben(Color.Black, Color.Cyan); 
                case 18:
                    return new KassePelrivexFarben(Color.Black, Color.DarkGray);
                case 19:
                    return new KassePelrivexFarben(Color.Black, Color.LightGreen); 
                case 20:
                    return new KassePelrivexFarben(Color.Black, Color.Magenta);
                case 21:
                    return new KassePelrivexFarben(Color.Black, Color.Red); 
                default:
                    return new KassePelrivexFarben(Color.White, Color.Cyan); 
                    
            }
        }
        /// <summary>
        /// Softer palette, used when UseHardColor is off. Codes 11 to 15 repeat codes 2 to 6, while
        /// code 10 differs from code 1. Any code outside 1 to 21 returns the default pair.
        /// </summary>
        private KassePelrivexFarben GetColor2(int farbe)
        {
            
            switch (farbe)
            {
                case 1:
                    return new KassePelrivexFarben(Color.White, Color.DodgerBlue);
                case 2:
                    return new KassePelrivexFarben(Color.White, Color.DarkTurquoise);
                case 3:
                    return new KassePelrivexFarben(Color.Black, Color.Silver);
                case 4:
                    return new KassePelrivexFarben(Color.White, Color.DarkSeaGreen);
                case 5:
                    return new KassePelrivexFarben(Color.White, Color.MediumOrchid);
                case 6:
                    return new KassePelrivexFarben(Color.White, Color.IndianRed);
                case 7:
                    return new KassePelrivexFarben(Color.Black, Color.Gold);
                case 8:
                    return new KassePelrivexFarben(Color.White, Color.Black);
                case 9:
                    return new KassePelrivexFarben(Color.White, Color.Chocolate);
                 
                case 10:
                    return new KassePelrivexFarben(Color.White, Color.SteelBlue);
                case 11:
                    return new KassePelrivexFarben(Color.White, Color.DarkTurquoise);
                case 12:
                    return new KassePelrivexFarben(Color.Black, Color.Silver);
                case 13:
                    return new KassePelrivexFarben(Color.White, Color.DarkSeaGreen);
                case 14:
                    return new KassePelrivexFarben(Color.White, Color.MediumOrchid);
                case 15:
                    return new KassePelrivexFarben(Color.White, Color.IndianRed);
                case 16:
                    return new KassePelrivexFarben(Color.Black, Color.LightSteelBlue);
                case 17:
                    return new KassePelrivexFarben(Color.Black, Color.PaleTurquoise);
                case 18:
                    return new KassePelrivexFarben(Color.Black, Color.Gainsboro);
                case 19:
                    return new KassePelrivexFarben(Color.Black, Color.PaleGreen);
                case 20:
                    return new KassePelrivexFarben(Color.Black, Color.Violet);
                case 21:
                    return new KassePelrivexFarben(Color.Black, Color.Salmon);
                default:
                    return new KassePelrivexFarben(Color.Black, Color.LightSteelBlue);

            }
        }

        /// <summary>
        /// Code 0 returns a pair built from pnArtikel.BackColor as read at the time of the call.
        /// Every other code goes to GetColor or GetColor2 depending on UseHardColor, and each call
        /// creates a new pair.
        /// </summary>
        private KassePelrivexFarben GetColors(int farbe)
        {
            if ( farbe == 0)
            {
                return new KassePelrivexFarben(Color.White, pnArtikel.BackColor);
            }

            if (_MKD.KasseDaten.UseHardColor)
                return  GetColor(farbe);
            else
                return  GetColor2(farbe);
        }


        /// <summary>
        /// The click is only buffered; tmClickBuffer_Tick handles it when no operation is running.
        /// </summary>
        void bArtikel_Click(object sender, EventArgs e)
        {
            _clickBuffer.Add((Sysbytes.ControlLibrary.SBButton)sender);
        }

        /// <summary>
        /// A double click queues the button in the same way as a click.
        /// </summary>
        void bArtikel_DoubleClick(object sender, EventArgs e)
        {
            _clickBuffer.Add((Sysbytes.ControlLibrary.SBButton)sender);
        }

        /// <summary>
        /// Handles the click buffer, one button per tick. Nothing happens while CheckCodeMaskeFile
        /// returns true for _MKD.WS.
        /// </summary>
        private void tmClickBuffer_Tick(object sender, EventArgs e)
        {
            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS))
                return;
            // While any busy flag is set, clicks stay queued. Once more than three seconds (by
            // TimeSpan.Seconds) have passed since vglDateTimeFlags, every flag, including
            // isChipPolling and clsVariablen.isButtonAktiv, is cleared and the clock restarts, so
            // the queue can continue on a later tick.
            if (isBonierungAktiv || isStornoAktiv || isUpDown || isPreiseRefreshAktiv || isLoading)
            {
                if ((DateTime.Now - vglDateTimeFlags).Seconds > 3)
                {
                    isBonierungAktiv = false;
                    isStornoAktiv = false;
                    isUpDown = false;
                    isPreiseRefreshAktiv = false;
                    isLoading = false;
                    isChipPolling = false;
                    clsVariablen.isButtonAktiv = false;
                    vglDateTimeFlags = DateTime.Now;
                }
            }
            else
            {
                // Each idle tick refreshes vglDateTimeFlags, so the three-second limit counts from
                // the last tick on which nothing was busy.
                vglDateTimeFlags = DateTime.Now;
                if (_clickBuffer != null)
                {
                    if (_clickBuffer.Count > 0)
                    {
                        // The newest queued button is handled first. List.Remove then drops the
                        // first entry equal to that button, which is an earlier entry if the same
                        // button was queued twice; either way, one entry leaves the buffer per
                        // tick.
                        Sysbytes.ControlLibrary.SBButton b = _clickBuffer[_clickBuffer.Count - 1];
                        ArtikelButtonClicked(b);
                        _clickBuffer.Remove(b);
                    }
                }
            }
        }

        /// <summary>
        /// Handles one queued button. A paging button sets arSparteDisp, arNextSite and
        /// isPreiseRefreshAktiv and requests current prices with a "PREISE?" request for aktSparte;
        /// isPreiseRefreshAktiv then holds back further clicks in tmClickBuffer_Tick. Any other
        /// button is booked with the quantity from the input box, and exceptions are shown in a
        /// message box.
        /// </summary>
        void ArtikelButtonClicked(Sysbytes.ControlLibrary.SBButton b)
        {
            try
            {
                if (b.Tag.ToString() == "NEXTSITE")
                {
                    arSparteDisp = aktSparte;
                    arNextSite = true;
                    isPreiseRefreshAktiv = true;
                    KassePelrivexFilePCOM.WriteKasseFile("PREISE?", aktSparte, _MKD.WS);
                }
                else
                {
                    if (b.Tag.ToString() == "PREVIOUSSITE")
                    {
                        arSparteDisp = aktSparte;
                        arNextSite = false;
                        isPreiseRefreshAktiv = true;
                        KassePelrivexFilePCOM.WriteKasseFile("PREISE?", aktSparte, _MKD.WS);
                    }
                    else
                    {
                        // In bPgm mode the pressed button is stored in btnStorePGMArtikel, and the
                        // booking still follows.
                        if (bPgm)
                        {
                            btnStorePGMArtikel = b;
                        }
                            // The quantity comes from txtEingabe, and non-numeric text throws into
                            // the message box. A zero entry falls back to lblEingabeOK, and then
                            // to 1 if that is not a number or is also zero.
                            double anz = double.Parse(txtEingabe.Text);
                            if (anz == 0)
                            {
                                if (!double.TryParse(lblEingabeOK.Text, out anz))
                                {
                                    anz = 1;
                                }
                            }
                            if (anz == 0)
                                anz = 1;
                            string Operator;
                            // A negative quantity becomes a "-" booking of its absolute amount;
                            // for example, -2 gives Operator "-" and menge 2000.
                            if (anz < 0)
                            {
                                anz = anz * -1;
                                Operator = "-";
                            }
                            else
                                Operator = "+";
                            // The article number is padded with zeros to 13 characters, so "4711"
                            // becomes "0000000004711".
                            string artnr = b.Tag.ToString().PadLeft(13, '0');
                            // The quantity is given in thousandths and truncated: 1.5 gives 1500,
                            // and 0.0004 gives 0.
                            int menge = Math.Abs((int)(anz * 1000));

                            // For side dishes the category is overwritten with "BEIL", and
                            // aktSparte keeps that value afterwards.
                            if (isFixeBeilagen)
                                aktSparte = "BEIL";
                            WriteBonierungToCode(Operator, menge, artnr, aktSparte);
                            ResetMengenEingabe();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Fehler bei der Eingabe " + ex.Message);
            }
        }

        void bArtikel_MouseDown(object sender, MouseEventArgs e)
        {
        }

        void bArtikel_MouseUp(object sender, MouseEventArgs e)
        {
        }

        void bArtikel_MouseLeave(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Writes a text-number request named after the pressed button, then closes the dialog. The
        /// press is ignored while CheckCodeMaskeFile returns true or any busy flag is set,
        /// isChipPolling and isMBAktiv included.
        /// </summary>
        private void btnTi_Click(object sender, EventArgs e)
        {
            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS))
                return;
            if (isBonierungAktiv == true || isStornoAktiv == true || isUpDown == true || isPreiseRefreshAktiv == true || isLoading == true || isChipPolling == true || isMBAktiv == true)
                return;

            if (txtEingabe.Text.Length > 0)
            {
                double tmpnr;
                if (!double.TryParse(txtEingabe.Text, out tmpnr))
                {
                    MessageBox.Show("Fehler bei der Eingabe");
                    return;
                }
                // The entry is multiplied by 100, rounded and padded with zeros to 16 digits; for
                // example, 12.5 gives "0000000000001250".
                long txtnr = (long) Math.Round(tmpnr * 100);
                KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), string.Format("{0:D16}",txtnr),_MKD.WS);
            }
            else
            {
                // With an empty input the request is written without a value.
                KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), _MKD.WS);
            }
            Close();
        }

        /// <summary>
        /// Keypad handler: it gives txtEingabe the focus and types the button's text into it with
        /// SendKeys. The press is refused while Caps Lock is on.
        /// </summary>
        private void btn0_Click(object sender, EventArgs e)
        {
            if (clsHelpFunc.GetCAPSLockStatus())
            {
                MessageBox.Show("Bitte CAPSLOCK auf der Tastatur deaktivieren!");
                return;
            }
            Button b = (Button)sender;
            // "C" first resets the field, to clsVariablen.SetToNull3NachKomma in quantity mode and
            // to "0" otherwise, and then still sends its own text like any other key.
            if (b.Text == "C")
            {

                if (eingabeMenge == true)
                {
                    txtEingabe.Text = clsVariablen.SetToNull3NachKomma;
                }
                else
                    txtEingabe.Text = "0";
            }
            txtEingabe.Focus();
            SendKeys.Send(b.Text);
        }
    }
}
