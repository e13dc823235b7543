/*
 * Builds the touch-button grids of this form. DisplaySparten and DisplaySubSparten fill pnSparten
 * with category buttons read from clsVariablen.tabKarten or tabSubSparten. DisplayArtikel and
 * DisplayArtikelNB fill pnArtikel with article buttons from tabArtikel, with prices taken by
 * position from the '|'-separated KasseDaten.Daten2. The methods share form fields:
 * letzterSpartenButton and arSparteDisp hold the first, red-marked category, and lastIndex and
 * seite carry article paging from one call to the next. Navigation buttons are marked only by
 * their Tag ("PREVIOUS", "NEXTSITE", "PREVIOUSSITE") and use the same click handlers as ordinary
 * buttons. Showing a category list also sends a "PREISE?" request through WriteKasseFile for the
 * first category.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex
{
	public partial class DboxBonieren : Form
	{
		#region Displays

		/// <summary>
		/// Displays the sparten of the given karte.
		/// </summary>
		private void DisplaySparten(string karte, bool previous)
		{
			// Base button size is 50 high by 65 wide; in Vollbild it is multiplied and truncated,
			// e.g. scaleX 1.5 gives 65 * 1.5 = 97.5, so w = 97.
			int xp = 0;
			int yp = 0;
			int h = 50;
			int w = 65;

			if (_MKD.KasseDaten.Vollbild)
			{
				h = ((int)(h * scaleY));
				w = ((int)(w * scaleX));
			}

			// The panel is rebuilt only when aktKarte differs from the card shown last time, or
			// when previous is true; otherwise isLoading is cleared and the existing buttons stay.
			// This return comes before SuspendLayout, so layout is never left suspended.
			if (aktKarte != vglaktKarte)
			{
				vglaktKarte = aktKarte;
			}
			else
			{
				if (previous == false)
				{
					isLoading = false;
					return;
				}
			}

			// hashproSp is rebuilt on every redraw and maps each spkurz to its beilpsp value,
			// which is later read into beilproSparte.
			hashproSp = new Hashtable();
			int counter = 0;
			// A row wraps when counter exceeds 7, so each row holds 8 buttons before yp moves down
			// by one button height.
			int splitterHor = 7;
			string firstSpkurz = string.Empty;

			try
			{
				SuspendLayout();
				pnSparten.Controls.Clear();

				// Single quotes are doubled so the card code cannot break the DataTable.Select
				// expression; without wildcards, LIKE compares the whole value.
				DataRow[] dr = clsVariablen.tabKarten.Select("kkurz LIKE '" + (karte ?? string.Empty).Replace("'", "''") + "'");
				// A row with an empty spkurz whose two names are both empty (text is just the
				// newline) is skipped. The skip happens before xp and counter change, so it leaves
				// no gap in the grid.
				string previousMarker = "\r\n";
				foreach (DataRow r in dr)
				{
					if (counter > splitterHor)
					{
						yp = yp + h;
						xp = 0;
						counter = 0;
					}
					Button b = new Button();
					b.Location = new Point(xp, yp);
					b.Text = r["spname"].ToString() + Environment.NewLine + r["spname2"].ToString();
					b.Tag = r["spkurz"].ToString();
					if (string.IsNullOrEmpty(b.Tag.ToString()) && b.Text == previousMarker)
					{
						continue;
					}
					// For a duplicate spkurz, only the beilpsp value of the first row is kept.
					if (hashproSp.Contains(r["spkurz"].ToString()) == false)
						hashproSp.Add(r["spkurz"].ToString(), r["beilpsp"].ToString());
					b.Height = h;
					b.Width = w;
					b.Font = new Font("Sans Serif", ((int)(10 * scaleFont)), FontStyle.Regular);
					Color ccol = Color.Cyan;
					if (_MKD.KasseDaten.UseHardColor == false)
						ccol = Color.PaleTurquoise;
					b.BackColor = GetColors(clsVariablen.ColorKarten).BackColor;
					b.ForeColor = GetColors(clsVariablen.ColorKarten).ForeColor;
					b.Click += new EventHandler(bsparte_Click);
					xp += w + 1;
					// The first button that is kept becomes the selected category: it is drawn
					// red, stored as letzterSpartenButton, and its beilpsp value becomes
					// beilproSparte.
					if (string.IsNullOrEmpty(firstSpkurz))
					{
						firstSpkurz = r["spkurz"].ToString();
						b.BackColor = Color.Red;
						letzterSpartenButton = b;
						if (hashproSp.ContainsKey(firstSpkurz))
							beilproSparte = hashproSp[firstSpkurz].ToString();
						else
							beilproSparte = string.Empty;
					}
					counter++;
					pnSparten.Controls.Add(b);
				}

				// Clearing pnSparten also removed pnBeilKarte. The saved sizes and positions are
				// restored before the panel is added back as the last control.
				if (isSizeSaved)
				{
					pnBeilKarte.Size = SizeOfPanelBeilKarte;
					pnBeilKarte.Location = LocationOfPanelBeilKarte;
					btnKarte.Size = SizeOfbtnKarte;
					btnKarte.Location = LocationOfbtnKarte;
					btnBeilagen.Size = SizeOfbtnBeilagen;
					btnBeilagen.Location = LocationOfbtnBeilage;
				}
				pnSparten.Controls.Add(pnBeilKarte);
				// arSparteDisp stays empty when the card has no displayable rows, and the price
				// request below is then sent with an empty code.
				arSparteDisp = firstSpkurz;
				if (NotRefreshPreis == false)
				{
					// The flag is set before the request is written. NotRefreshPreis suppresses
					// both the flag and the request.
					isPreiseRefreshAktiv = true;
					KassePelrivexFilePCOM.WriteKasseFile("PREISE?", firstSpkurz, _MKD.WS);
				}
			}
			catch (Exception ex)
			{
				// Errors are logged and shown to the user; the finally block still resumes the
				// layout suspended above.
				WriteLog.OnLogFileEvent(
					new object(),
					new LogFileArgs(ex, "DisplaySparten", ex.Message,
						"DboxBonieren"));
				MessageBox.Show(ex.Message + "DisplaySparten");
			}
			finally
			{
				ResumeLayout();
			}
		}

		/// <summary>
		/// Display of Subsparten (Childs)
		/// </summary>
		/// <param name="karte">The karte as string.</param>
		/// <param name="hauptsparte">The hauptsparte as string.</param>
		private void DisplaySubSparten(string karte, string hauptsparte)
		{
			int xp = 0;
			int yp = 0;
			int h = 50;
			int w = 65;

			if (_MKD.KasseDaten.Vollbild)
			{
				h = ((int)(h * scaleY));
				w = ((int)(w * scaleX));
			}

			// Button colors come from GetColors(ColorKarten), but when UseHardColor is false the
			// background is replaced by PaleTurquoise. The back button always uses LightGreen.
			Color col = Color.Cyan;
			Color zurCol = Color.LightGreen;
			col = GetColors(clsVariablen.ColorKarten).BackColor;
			Color fore = GetColors(clsVariablen.ColorKarten).ForeColor;
			if (_MKD.KasseDaten.UseHardColor == false)
				col = Color.PaleTurquoise;

			int counter = 0;
			int splitterHor = 7;
			string firstSpkurz = string.Empty;
			// One fixed Arial 9 font is shared by all buttons on this panel and is not scaled by
			// scaleFont.
			Font myFont = new Font("Arial", 9, FontStyle.Regular);

			try
			{
				pnSparten.Controls.Clear();
				DataTable temp = clsVariablen.tabSubSparten;
				// Sub-categories are filtered by both the card and the main category, with quotes
				// doubled in both values.
				DataRow[] dr = temp.Select("kkurz LIKE '" + (karte ?? string.Empty).Replace("'", "''") + "'" + " AND sparte LIKE '" + (hauptsparte ?? string.Empty).Replace("'", "''") + "' ");
				foreach (DataRow r in dr)
				{
					if (counter > splitterHor)
					{
						yp = yp + h;
						xp = 0;
						counter = 0;
					}

					Button b = new Button();
					AddButtonToPanel(b, r["subname"].ToString(), r["subname2"].ToString(), r["subsp"].ToString(), xp, yp, h, w, myFont, col, fore);
					b.Click += new EventHandler(bsparte_Click);
					xp += w + 1;
					// The first sub-category is marked red and becomes letzterSpartenButton, as in
					// DisplaySparten.
					if (string.IsNullOrEmpty(firstSpkurz))
					{
						firstSpkurz = r["subsp"].ToString();
						letzterSpartenButton = b;
						b.BackColor = Color.Red;
					}
					counter++;
					pnSparten.Controls.Add(b);
				}
				// Before the back button is placed, the row wraps once more than five buttons are
				// on it. For example, 6 buttons on the last row give counter 6, so "Zurück" starts
				// a new row, while 3 buttons leave it on the same row.
				if (counter > 4)
				{
					yp = yp + h;
					xp = 0;
					counter = 0;
				}
				Button b2 = new Button();
				// The back button differs from the other buttons only by its "PREVIOUS" tag; it
				// goes through the same bsparte_Click handler.
				AddButtonToPanel(b2, "Zurück", string.Empty, "PREVIOUS", xp, yp, h, w, myFont, zurCol, fore);
				b2.Click += new EventHandler(bsparte_Click);
				xp += w + 1;
				counter++;
				pnSparten.Controls.Add(b2);
				if (isSizeSaved)
				{
					pnBeilKarte.Size = SizeOfPanelBeilKarte;
					pnBeilKarte.Location = LocationOfPanelBeilKarte;
					btnKarte.Size = SizeOfbtnKarte;
					btnKarte.Location = LocationOfbtnKarte;
					btnBeilagen.Size = SizeOfbtnBeilagen;
					btnBeilagen.Location = LocationOfbtnBeilage;
				}
				pnSparten.Controls.Add(pnBeilKarte);
				// Unlike DisplaySparten, the price request here is sent on every call, with no
				// NotRefreshPreis check and without SuspendLayout or ResumeLayout.
				isPreiseRefreshAktiv = true;
				arSparteDisp = firstSpkurz;
				KassePelrivexFilePCOM.WriteKasseFile("PREISE?", firstSpkurz, _MKD.WS);
			}
			catch (Exception ex)
			{
				WriteLog.OnLogFileEvent(
					new object(),
					new LogFileArgs(ex, "DisplaySubSparten", ex.Message,
						"DboxBonieren"));
				MessageBox.Show(ex.Message + " DisplaySubSparten");
			}
		}

		/// <summary>
		/// Adds the button to panel.
		/// </summary>
		/// <param name="b">The button to be erected.</param>
		/// <param name="name">The name as string.</param>
		/// <param name="name2">The name2 as string.</param>
		/// <param name="tag">The tag as string.</param>
		/// <param name="xpos">The xpos as int defines the location in x direction.</param>
		/// <param name="ypos">The ypos as int defines the location in y direction.</param>
		/// <param name="height">The height as integer.</param>
		/// <param name="width">The width as integer.</param>
		/// <param name="f">Font as private object.</param>
		/// <param name="c">The c as Color defines the background color of the button.</param>
		/// <param name="fore">Color fore.</param>
		private void AddButtonToPanel(Button b, string name, string name2, string tag,
			int xpos, int ypos, int height, int width, Font f, Color c, Color fore)
		{
			// Fills an existing button in place with a two-line text (name, newline, name2). The
			// font and colors are passed in, so all callers can share one Font object.
			b.Location = new Point(xpos, ypos);
			b.Text = name + Environment.NewLine + name2;
			b.Tag = tag;
			b.Height = height;
			b.Width = width;
			b.Font = f;
			b.BackColor = c;
			b.ForeColor = fore;
		}

		/// <summary>
		/// Checks the sub_sparten for a specific Hauptsparte.
		/// </summary>
		/// <param name="karte">The karte.</param>
		/// <param name="hauptsparte">The hauptsparte.</param>
		/// <returns></returns>
		private bool CheckSubSparten(string karte, string hauptsparte)
		{
			// Returns true if the card has at least one sub-category row for this main category,
			// and records that main category in aktHauptSparte. Without such rows it clears
			// aktHauptSparte. After an exception it returns false and leaves aktHauptSparte
			// unchanged.
			try
			{
				DataTable temp = clsVariablen.tabSubSparten;
				DataRow[] dr = temp.Select("kkurz LIKE '" + (karte ?? string.Empty).Replace("'", "''") + "'" + " AND sparte LIKE '" + (hauptsparte ?? string.Empty).Replace("'", "''") + "' ");
				if (dr.GetLength(0) > 0)
				{
					aktHauptSparte = hauptsparte;
					return true;
				}
				aktHauptSparte = string.Empty;
				return false;
			}
			catch (Exception ex)
			{
				WriteLog.OnLogFileEvent(
					new object(),
					new LogFileArgs(ex, "CheckSubSparten", ex.Message,
						"DboxBonieren"));
				MessageBox.Show(ex.Message);
				return false;
			}
		}

		/// <summary>
		/// Displays the artikel.
		/// </summary>
		/// <param name="sparte">The sparte</param>
		///  <param name="nextsite">True if a other site shall be displayed</param>
		private void DisplayArtikel(string sparte, bool nextsite)
		{
			aktSparte = sparte;

			int xp = 0;
			int yp = 0;
			int h = 113;
			int w = 105;
			// Article type "V" is listed normally and "E" when tiFassung is set. tiFassung also
			// shows the unit (einheit) on the button instead of a price.
			string art = "V";
			if (tiFassung)
				art = "E";

			int readCount = 0;
			int cnt = 0;
			int buttonCounter = 0;
			int posCounter = 0;
			bool isMaximum = false;
			Font textfont = new Font("Sans Serif", ((int)(12 * scaleFont)), FontStyle.Bold);
			int breaker = 4;
			Color col = Color.LightYellow;

			try
			{
				SuspendLayout();
				//Clear Panel
				for (int i = pnArtikel.Controls.Count - 1; i >= 0; i--)
				{
					Control cd = pnArtikel.Controls[i];
					pnArtikel.Controls.Remove(cd);
					Font oldFont = cd.Font;
					cd.Dispose();
					if (oldFont != null && oldFont != Control.DefaultFont)
						oldFont.Dispose();
				}
				pnArtikel.Controls.Clear();

				//Get Products
				DataRow[] dr;
				// A following page selects only rows whose index is above lastIndex, the last
				// article drawn before. posCounter starts at 71 so that price lookup goes on from
				// the 72nd Daten2 entry, after the 71 articles on page one.
				if (nextsite == true)
				{
					if (_MKD.KasseDaten.IsEkistVk && tiFassung == false)
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'"
							+ " AND index > " + lastIndex.ToString());
					else
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'"
							+ " AND index > " + lastIndex.ToString());
					posCounter = 71;
					seite++;
				}
				else
				{
					if (_MKD.KasseDaten.IsEkistVk && tiFassung == false)
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'");
					else
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'");
					seite = 1;
				}
				// readCount picks the size tier. On a following page it counts one extra slot for
				// the back button.
				readCount = dr.GetLength(0);
				double d1 = 9, d2 = 10, d3 = 11;
				if (nextsite == true)
					readCount++;	//Für Zurück-Button
				// Size tiers, with wrap when cnt exceeds breaker: up to 25 rows gives 105x113, 5
				// per row, 12 bold; 26-36 gives 88x96, 6 per row; 37-56 gives 7 per row at 75x82
				// or 75x71; above 56, or on a following page, gives 65x64, 8 per row, 9 point. For
				// example, 40 articles give 75x82 with 10 bold.
				if (readCount > 56 || nextsite == true)
				{
					w = 65;
					h = 64;
					breaker = 7;
					textfont = new Font("Sans Serif", ((int)(d1 * scaleFont)), FontStyle.Regular);
				}
				if (readCount > 36 && readCount <= 49)
				{
					w = 75;
					h = 82;
					breaker = 6;
					textfont = new Font("Sans Serif", ((int)(d2 * scaleFont)), FontStyle.Bold);
				}
				if (readCount > 25 && readCount <= 36)
				{
					w = 88;
					h = 96;
					breaker = 5;
					textfont = new Font("Sans Serif", ((int)(d3 * scaleFont)), FontStyle.Bold);
				}
				if (readCount > 49 && readCount <= 56)
				{
					w = 75;
					h = 71;
					breaker = 6;
					textfont = new Font("Sans Serif", ((int)(d2 * scaleFont)), FontStyle.Bold);
				}
				if (nextsite == true)
				{
					w = 65;
					h = 64;
					breaker = 7;
					textfont = new Font("Sans Serif", ((int)(d1 * scaleFont)), FontStyle.Bold);
				}

				if (_MKD.KasseDaten.Vollbild)
				{
					h = ((int)(h * scaleY));
					w = ((int)(w * scaleX));
				}

				// Prices are matched to articles by position only, so Daten2 must list them in the
				// same order as the selected rows. A missing or unparsable entry throws, and the
				// exception is logged with the panel half filled.
				string[] Prices = _MKD.KasseDaten.Daten2.Split('|');
				foreach (DataRow r in dr)
				{
					if (cnt > breaker)
					{
						yp = yp + h;
						xp = 0;
						cnt = 0;
					}

					Sysbytes.ControlLibrary.SBButton b = new Sysbytes.ControlLibrary.SBButton();
					if (clsVariablen.isWeakProcessor)
					{
						b.RoundedCorners = false;
						b.ShowFocusCue = false;
					}
					// Once 71 buttons are placed (buttonCounter 0 to 70), the 72nd slot becomes a
					// red "-->>" button tagged NEXTSITE and the loop ends after adding it. On page
					// 2 the loop stops instead and adds no next button.
					if (buttonCounter > 70)
					{
						if (seite != 2)
						{
							b.Location = new Point(xp, yp);
							b.Text = "-->>";
							b.Tag = "NEXTSITE";
							b.Height = h;
							b.Width = w;
							b.Font = textfont;
							b.BackColor = Color.Red;
						}

						if (seite == 2)
						{
							break;
						}
						isMaximum = true;
					}
					else
					{
						string pr = string.Empty;
						if (tiFassung)
						{
							pr = r["einheit"].ToString();
						}
						else
						{
							if (double.Parse(Prices[posCounter]) > 0)
								pr = clsHelpFunc.GetFormatedDouble2(Prices[posCounter]);
						}
						b.Location = new Point(xp, yp);
						var t = r["arbez"].ToString();
						// arzeile2 and arzeile3 are 1-based positions where the second and third
						// text lines start. A position past the text length becomes 0, and pos3 is
						// dropped unless it lies after a non-zero pos2.
						int pos2 = int.Parse(r["arzeile2"].ToString());
						int pos3 = int.Parse(r["arzeile3"].ToString());
						if (t.Length < pos2)
							pos2 = 0;
						if (t.Length < pos3)
							pos3 = 0;
						if ((pos2 == 0 && pos3 > 0) || pos3 <= pos2)
						{
							pos3 = 0;
						}
						if (pos2 == 0 && pos3 == 0)
						{
							b.Text = r["arbez"].ToString().Trim() + Environment.NewLine + pr;
						}
						else
						{
							if (pos2 > 0 && pos3 == 0)
							{
								b.Text = r["arbez"].ToString().Substring(0, pos2 - 1).Trim() + Environment.NewLine +
								         r["arbez"].ToString().Substring(pos2 - 1).Trim() + Environment.NewLine + pr;
							}
							else
							{
								// Example: "Schnitzel Wiener Art" with pos2 11 and pos3 18 gives
								// Substring(0,10) "Schnitzel", Substring(10,7) "Wiener" and
								// Substring(17) "Art", followed by the price line.
								int rest = pos3 - pos2;
								string s1 = r["arbez"].ToString().Substring(0, pos2 - 1).Trim();
								string s2 = r["arbez"].ToString().Substring(pos2 - 1, rest).Trim();
								string s3 = r["arbez"].ToString().Substring(pos3 - 1).Trim();
								b.Text = s1.Trim() + Environment.NewLine + s2.Trim() + Environment.NewLine +
								         s3.Trim()
								         + Environment.NewLine + pr;
							}
						}
						b.Tag = r["arnr"].ToString();
						b.Height = h;
						b.Width = w;
						b.Font = textfont;
						b.BackColor = Color.Cyan;
						// lastIndex ends up holding the index of the last article drawn, which is
						// the lower bound for the next page.
						lastIndex = int.Parse(r["index"].ToString());
					}

					// An article with farbe 0 keeps its grid slot but gets no text and no
					// handlers. The next-page button keeps its red color and gets its handlers
					// even though farbe is read from its row.
					int f = int.Parse(r["farbe"].ToString());
					if (f == 0 && isMaximum == false)
						b.Text = string.Empty;
					if (isMaximum == false)
					{
						b.BackColor = GetColors(f).BackColor;
						b.ForeColor = GetColors(f).ForeColor;
					}
					// The SBButton style repeats the solid background for both gradient colors and
					// the glow, so the button looks the same when the mouse is over it. On a weak
					// processor the highlight is turned off, like the rounded corners above.
					b.DefaultStyle.BackColor1 = b.BackColor;
					b.DefaultStyle.BackColor2 = b.BackColor;
					b.DefaultStyle.GlowColor = b.BackColor;
					if (clsVariablen.isWeakProcessor)
						b.DefaultStyle.HightLightOpacity1 = 0;
					else
						b.DefaultStyle.HightLightOpacity1 = 200;
					b.DefaultStyle.HightLightOpacity2 = 0;
					b.DefaultStyle.TextColor = b.ForeColor;
					b.DefaultStyle.Font = textfont;
					b.MouseOverStyle = b.DefaultStyle;
					if (f != 0 || isMaximum)
					{
						b.Click += new EventHandler(bArtikel_Click);
						b.DoubleClick += new EventHandler(bArtikel_DoubleClick);
						b.MouseDown += new MouseEventHandler(bArtikel_MouseDown);
						b.MouseUp += new MouseEventHandler(bArtikel_MouseUp);
						b.MouseLeave += new EventHandler(bArtikel_MouseLeave);
					}
					xp += w + 1;
					cnt++;
					buttonCounter++;
					posCounter++;
					pnArtikel.Controls.Add(b);
					if (isMaximum == true)
					{
						break;
					}
				}

				// On a following page a red "<<--" button tagged PREVIOUSSITE is added after the
				// articles, wrapping first if the row is full. It handles Click only.
				if (nextsite == true)
				{
					if (cnt > breaker)
					{
						yp = yp + h;
						xp = 0;
						cnt = 0;
					}

					Sysbytes.ControlLibrary.SBButton b = new Sysbytes.ControlLibrary.SBButton();
					b.Location = new Point(xp, yp);
					b.Text = "<<--";
					b.Tag = "PREVIOUSSITE";
					b.Height = h;
					b.Width = w;
					b.Font = textfont;
					b.BackColor = Color.Red;
					b.Click += new EventHandler(bArtikel_Click);
					isMaximum = true;
					pnArtikel.Controls.Add(b);
				}
			}
			catch (Exception ex)
			{
				// Errors here are only logged; no message box is shown, unlike the category
				// methods.
				WriteLog.OnLogFileEvent(
					new object(),
					new LogFileArgs(ex, "DisplayArtikel", ex.Message,
						"DboxBonieren"));
				return;
			}
			finally
			{
				ResumeLayout();
			}
		}

		/// <summary>
		/// Displays the artikel NB.
		/// </summary>
		/// <param name="sparte">The sparte</param>
		///  <param name="nextsite">True if a other site shall be displayed</param>
		private void DisplayArtikelNB(string sparte, bool nextsite)
		{
			// Same selection, sizing, text splitting and paging as DisplayArtikel, but with
			// standard Buttons. It does not suspend layout, dispose removed controls or fonts, or
			// touch seite.
			aktSparte = sparte;

			int xp = 0;
			int yp = 0;
			int h = 113;
			int w = 105;
			string art = "V";
			if (tiFassung)
				art = "E";

			int readCount = 0;
			int cnt = 0;
			int buttonCounter = 0;
			int posCounter = 0;
			bool isMaximum = false;
			Font textfont = new Font("Sans Serif", ((int)(12 * scaleFont)), FontStyle.Bold);
			int breaker = 4;
			Color col = Color.LightYellow;

			try
			{

				//Clear Panel
				foreach (Control cd in pnArtikel.Controls)
				{
					pnArtikel.Controls.Remove(cd);
				}
				pnArtikel.Controls.Clear();

				//Get Products
				DataRow[] dr;
				if (nextsite == true)
				{
					if (_MKD.KasseDaten.IsEkistVk && tiFassung == false)
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'" + " AND index > " + lastIndex.ToString());
					else
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'" + " AND index > " + lastIndex.ToString());
					// posCounter continues at price entry 72 as in DisplayArtikel, but seite is
					// not incremented here.
					posCounter = 71;
				}
				else
				{
					if (_MKD.KasseDaten.IsEkistVk && tiFassung == false)
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'");
					else
						dr = clsVariablen.tabArtikel.Select("art LIKE '" + art + "'" + " AND sparte LIKE '" + (sparte ?? string.Empty).Replace("'", "''") + "'");
				}
				readCount = dr.GetLength(0);
				double d1 = 9, d2 = 10, d3 = 11;
				if (nextsite == true)
					readCount++;	//Für Zurück-Button
				if (readCount > 56 || nextsite == true)
				{
					w = 65;
					h = 64;
					breaker = 7;
					textfont = new Font("Sans Serif", ((int)(d1 * scaleFont)), FontStyle.Regular);
				}
				if (readCount > 36 && readCount <= 49)
				{
					w = 75;
					h = 82;
					breaker = 6;
					textfont = new Font("Sans Serif", ((int)(d2 * scaleFont)), FontStyle.Bold);
				}
				if (readCount > 25 && readCount <= 36)
				{
					w = 88;
					h = 96;
					breaker = 5;
					textfont = new Font("Sans Serif", ((int)(d3 * scaleFont)), FontStyle.Bold);
				}
				if (readCount > 49 && readCount <= 56)
				{
					w = 75;
					h = 71;
					breaker = 6;
					textfont = new Font("Sans Serif", ((int)(d2 * scaleFont)), FontStyle.Bold);
				}
				if (nextsite == true)
				{
					w = 65;
					h = 64;
					breaker = 7;
					textfont = new Font("Sans Serif", ((int)(d1 * scaleFont)), FontStyle.Bold);
				}

				if (_MKD.KasseDaten.Vollbild)
				{
					h = ((int)(h * scaleY));
					w = ((int)(w * scaleX));
				}

				string[] Prices = _MKD.KasseDaten.Daten2.Split('|');
				foreach (DataRow r in dr)
				{
					if (cnt > breaker)
					{
						yp = yp + h;
						xp = 0;
						cnt = 0;
					}

					Button b = new Button();
					// There is no page check here, so any page with more than 71 remaining rows
					// ends with a "-->>" NEXTSITE button.
					if (buttonCounter > 70)
					{
						b.Location = new Point(xp, yp);
						b.Text = "-->>";
						b.Tag = "NEXTSITE";
						b.Height = h;
						b.Width = w;
						b.Font = textfont;
						b.BackColor = Color.Red;
						isMaximum = true;
					}
					else
					{
						string pr = string.Empty;
						if (tiFassung)
						{
							pr = r["einheit"].ToString();
						}
						else
						{
							if (double.Parse(Prices[posCounter]) > 0)
								pr = clsHelpFunc.GetFormatedDouble2(Prices[posCounter]);
						}
						b.Location = new Point(xp, yp);
						var t = r["arbez"].ToString();
						int pos2 = int.Parse(r["arzeile2"].ToString());
						int pos3 = int.Parse(r["arzeile3"].ToString());
						if (t.Length < pos2)
							pos2 = 0;
						if (t.Length < pos3)
							pos3 = 0;
						if ((pos2 == 0 && pos3 > 0) || pos3 <= pos2)
						{
							pos3 = 0;
						}
						if (pos2 == 0 && pos3 == 0)
						{
							b.Text = r["arbez"].ToString().Trim() + Environment.NewLine + pr;
						}
						else
						{
							if (pos2 > 0 && pos3 == 0)
							{
								b.Text = r["arbez"].ToString().Substring(0, pos2 - 1).Trim() + Environment.NewLine +
								         r["arbez"].ToString().Substring(pos2 - 1).Trim() + Environment.NewLine + pr;
							}
							else
							{
								int rest = pos3 - pos2;
								string s1 = r["arbez"].ToString().Substring(0, pos2 - 1).Trim();
								string s2 = r["arbez"].ToString().Substring(pos2 - 1, rest).Trim();
								string s3 = r["arbez"].ToString().Substring(pos3 - 1).Trim();
								b.Text = s1.Trim() + Environment.NewLine + s2.Trim() + Environment.NewLine +
								         s3.Trim()
								         + Environment.NewLine + pr;
							}
						}
						b.Tag = r["arnr"].ToString();
						b.Height = h;
						b.Width = w;
						b.Font = textfont;
						b.BackColor = Color.Cyan;
						lastIndex = int.Parse(r["index"].ToString());
					}

					int f = int.Parse(r["farbe"].ToString());
					if (f == 0 && isMaximum == false)
						b.Text = string.Empty;
					if (isMaximum == false)
					{
						b.BackColor = GetColors(f).BackColor;
						b.ForeColor = GetColors(f).ForeColor;
					}
					// A standard Button has no style object, so only the shared font is set again.
					// A Button with farbe 0 shows no text and raises no events.
					b.Font = textfont;
					if (f != 0 || isMaximum)
					{
						b.Click += new EventHandler(bArtikel_Click);
						b.DoubleClick += new EventHandler(bArtikel_DoubleClick);
						b.MouseDown += new MouseEventHandler(bArtikel_MouseDown);
						b.MouseUp += new MouseEventHandler(bArtikel_MouseUp);
						b.MouseLeave += new EventHandler(bArtikel_MouseLeave);
					}
					xp += w + 1;
					cnt++;
					buttonCounter++;
					posCounter++;
					pnArtikel.Controls.Add(b);
					if (isMaximum == true)
					{
						break;
					}
				}

				if (nextsite == true)
				{
					if (cnt > breaker)
					{
						yp = yp + h;
						xp = 0;
						cnt = 0;
					}

					Button b = new Button();
					b.Location = new Point(xp, yp);
					b.Text = "<<--";
					b.Tag = "PREVIOUSSITE";
					b.Height = h;
					b.Width = w;
					b.Font = textfont;
					b.BackColor = Color.Red;
					b.Click += new EventHandler(bArtikel_Click);
					isMaximum = true;
					pnArtikel.Controls.Add(b);
				}
			}
			catch (Exception ex)
			{
				// Failures are logged under the name "DisplayArtikel" and not shown to the user.
				WriteLog.OnLogFileEvent(
					new object(),
					new LogFileArgs(ex, "DisplayArtikel", ex.Message,
						"DboxBonieren"));
			}
		}
		#endregion
	}
}
