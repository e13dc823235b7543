/*
 * Drives the order window with the test as the back end. Open shows the window for a table and
 * answers its first price request. Press and Keyboard act on its buttons and entry box, and
 * Refreshed sends the table's positions and waits until the window is idle with that many rows. A
 * booking answers BONIERUNG with the sign, the quantity in thousandths padded to eight digits, the
 * article padded to thirteen digits, the chosen position and the section. Other keys answer a
 * PBTXTNR code, after which the test sends the follow-up dialog.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// Order entry, each job from the front-end's start (in this process) with the test as the
    /// back end: it opens the order window for table 12 on card K1, answers its price requests and
    /// sends the table's positions after each booking. Typing goes to the focused box as keyboard
    /// messages (Backend.Keyboard).
    /// </summary>
    public class OrderEntryTests
    {
        // Key codes of the 24 function keys, table 12,00, guest, price level, retro number, card,
        // day, waiter, VAT rate.
        internal const string Tisch = "01|02|04|06|07|08|09|10|11|12|14|17|20|21|22|23|24|25|27|28|29|30|00|00|01200|MAIER|Maier Anna|1||K1|250315|Kellner 1|1";

        /// <summary>Opens the order window and answers its request for the first section's prices.</summary>
        internal static DboxBonieren Open(Backend b, string tisch = Tisch)
        {
            b.Send("SHOW-DBOXBONIEREN", tisch);
            // The window first asks for section GETR's prices, and the two prices in cents then
            // let it build its article buttons.
            Assert.Equal(new[] { "PREISE?", "GETR|" }, b.Answer());
            b.Send("REFRESH-DBOXPREISE", "280|260");
            DboxBonieren w = b.Dialog<DboxBonieren>();
            // The article buttons are built only after the prices arrive, so the test polls for
            // button 101 before using the window.
            Backend.Wait(() => b.OnUi(() => Backend.Buttons(w).Any(x => "101".Equals(x.Tag))));
            // Activating the window lets keyboard messages reach its focused box.
            b.Activate(w);
            return w;
        }

        /// <summary>A position line of the table as the back end sends it (quantity, price in cents).</summary>
        internal static string Position(string nr, string text, int menge, int preis)
        {
            // Quantity 2 at 280 gives 00001|Cola 0,3|+|00002000|2|1|  |280|  |0|0|+|560|00001:
            // thousandths to eight digits, the count, the price, and the line total 2 × 280 = 560
            // in cents.
            return nr + "|" + text + "|+|" + (menge * 1000).ToString("D8") + "|" + menge + "|1|  |" + preis + "|  |0|0|+|" + menge * preis + "|" + nr;
        }

        internal static void Refreshed(Backend b, DboxBonieren w, params string[] positions)
        {
            // REFRESH-TISCH comes first, followed by one line per position, and with no positions
            // the table is empty.
            b.Send(new[] { "REFRESH-TISCH" }.Concat(positions).ToArray());
            // The wait ends only when no booking, storno or chip poll is running and the row count
            // matches, so later checks do not see an old list.
            Backend.Wait(() => b.OnUi(() => !w.isBonierungAktiv && !w.isStornoAktiv && !w.isChipPolling
                && ((ListView)Backend.Find(w, "lstPositionen")).Items.Count == positions.Length));
        }

        static string[] Rows(Backend b, DboxBonieren w)
        {
            // A row's text is the position's first column.
            return b.OnUi(() => ((ListView)Backend.Find(w, "lstPositionen")).Items.Cast<ListViewItem>().Select(i => i.Text).ToArray());
        }

        [Fact]
        public void BooksBySectionArticleAndCard()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                // Pressing the SPEI section asks for that section's prices before its articles can
                // be booked.
                b.Press(w, x => "SPEI".Equals(x.Tag));
                Assert.Equal(new[] { "PREISE?", "SPEI|" }, b.Answer());
                b.Send("REFRESH-DBOXPREISE", "1450|1650");
                // The caption holds the name's words and the price on separate lines, so 1650
                // cents shows as 16,50.
                b.Press(w, x => "202".Equals(x.Tag) && x.Text == "Wiener" + Environment.NewLine + "Schnitzel" + Environment.NewLine + "16,50");
                // One piece is 00001000, no position is chosen, and the section is SPEI.
                Assert.Equal(new[] { "BONIERUNG", "+|00001000|0000000000202||SPEI|" }, b.Answer());
                Refreshed(b, w, Position("00001", "Wiener Schnitzel", 1, 1650));
                Assert.Equal(new[] { "Wiener Schnitzel" }, Rows(b, w));

                // Another card closes the window; the back end opens it again on that card.
                b.Press(w, "btnKarte");
                DboxZlDisp karten = b.Dialog<DboxZlDisp>();
                // Card K2 is picked by its text rather than its index.
                b.OnUi(() => ((ListView)Backend.Find(karten, "lstZlDisp")).Items.Cast<ListViewItem>().First(i => i.Text == "K2").Selected = true);
                b.Click(karten, "btnClose");
                // The answer names the new card, and the window hides until the back end opens it
                // again.
                Assert.Equal(new[] { "PBTXTNR07", "K2|" }, b.Answer());
                Backend.Wait(() => b.OnUi(() => !w.Visible));
                b.Send("SHOW-DBOXBONIEREN", Tisch.Replace("|K1|", "|K2|"));
                // Reopened on card K2, the window asks prices for section BAR.
                Assert.Equal(new[] { "PREISE?", "BAR|" }, b.Answer());
            }
        }

        [Fact]
        public void QuantityThenArticleNumber()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                // 2,5 followed by x sets a quantity, shown with three decimals as 2,500, and Enter
                // confirms it.
                b.Keyboard(w, "2,5x\r");
                Assert.Equal("2,500", b.OnUi(() => Backend.Find(w, "lblEingabeOK").Text));
                b.Keyboard(w, "202\r");
                // Quantity 2,5 becomes 00002500, and a booking by typed number carries no section.
                Assert.Equal(new[] { "BONIERUNG", "+|00002500|0000000000202|||" }, b.Answer());
                Refreshed(b, w, Position("00001", "Wiener Schnitzel", 2, 1650));
                // A number above 999 is no quantity but an article, booked once (to the position
                // chosen, the last).
                b.Keyboard(w, "4711\r");
                // The article pads to thirteen digits, the quantity is one piece, and the last
                // position 00001 is carried.
                Assert.Equal(new[] { "BONIERUNG", "+|00001000|0000000004711|00001||" }, b.Answer());
            }
        }

        [Fact]
        public void PlusMinusTurnsTheQuantitysSign()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                // The +/- key's minus, typed after the quantity.
                b.Keyboard(w, "3-");
                // The minus moves to the front, so 3 then - reads -3.
                Assert.Equal("-3", b.OnUi(() => Backend.Find(w, "txtEingabe").Text));
                b.Press(w, x => "101".Equals(x.Tag));
                // The sign field turns to -, while the quantity stays 3 pieces as 00003000.
                Assert.Equal(new[] { "BONIERUNG", "-|00003000|0000000000101||GETR|" }, b.Answer());
            }
        }

        [Fact]
        public void StornoOfThePositionChosen()
        {
            using (Backend b = new Backend().StartHere())
            {
                // Positions sent before the window opens are listed once it does.
                b.Send("REFRESH-TISCH", Position("00001", "Cola 0,3", 2, 280), Position("00002", "Apfelsaft 0,3", 1, 260));
                DboxBonieren w = Open(b);
                Assert.Equal(new[] { "Cola 0,3", "Apfelsaft 0,3" }, Rows(b, w));
                b.OnUi(() => ((ListView)Backend.Find(w, "lstPositionen")).Items[0].Selected = true);
                b.Press(w, "btnSto");
                // Storno answers the key's code with its caption, then the chosen first row as
                // 01|.
                Assert.Equal(new[] { "PBTXTNR08|Storno   (F6)", "01|" }, b.Answer());
                Refreshed(b, w, Position("00002", "Apfelsaft 0,3", 1, 260));
                // After the refresh only the remaining position is listed.
                Assert.Equal(new[] { "Apfelsaft 0,3" }, Rows(b, w));
            }
        }

        [Fact]
        public void PriceEntryAndTextChoice()
        {
            using (Backend b = new Backend().StartHere())
            {
                Open(b);
                // SHOW-DBOXPREIS asks a free price for the named article.
                b.Send("SHOW-DBOXPREIS", "Tagesempfehlung");
                DboxPreis preis = b.Dialog<DboxPreis>();
                b.Type(preis, "12");
                b.Click(preis, "btnKomma");
                b.Type(preis, "5");
                b.Click(preis, "btnOK");
                // 12, the comma key and then 5 enter 12,5, which answers 1250 cents padded to
                // seven digits.
                Assert.Equal(new[] { "OK", "0001250|" }, b.Answer());

                b.Send("SHOW-DBOXARTEXT", "Rechnung|Bewirtung|Quittung");
                // The text choice uses the same form, listing the sent texts.
                DboxPreis text = b.Dialog<DboxPreis>();
                b.OnUi(() => ((ListBox)Backend.Find(text, "lstTexte")).SelectedIndex = 1);
                b.Click(text, "btnOK");
                // Index 1 answers 2|, the text's one-based number.
                Assert.Equal(new[] { "OK", "2|" }, b.Answer());
            }
        }

        [Fact]
        public void EmptyPriceIsRefusedAndTheDialogStaysOpen()
        {
            using (Backend b = new Backend().StartHere())
            {
                Open(b);
                b.Send("SHOW-DBOXPREIS", "Tagesempfehlung");
                DboxPreis preis = b.Dialog<DboxPreis>();
                // OK with nothing typed is refused by a message box.
                b.Click(preis, "btnOK");
                Form fehler = b.SystemMessageBox();
                // The order window's message (Mono's message box keeps its text in msgbox_text), and no answer.
                Assert.StartsWith("Fehler bei der Eingabe", (string)fehler.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(fehler));
                // maske-code001.txt does not appear, so nothing has been answered.
                Assert.False(File.Exists(Path.Combine(b.Dir, "maske-code001.txt")));
                b.OnUi(() => { fehler.Close(); return true; });
                // The dialog is still open and takes the next entry, so 9 answers 0000900|.
                b.Type(preis, "9");
                b.Click(preis, "btnOK");
                Assert.Equal(new[] { "OK", "0000900|" }, b.Answer());
            }
        }

        [Fact]
        public void KeyTenWithAnEmptyEntrySendsZero()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                // Backspace clears the box's "0,000", selected as it is.
                b.Keyboard(w, "\b");
                // The cleared box stays empty, so the next key sends no typed quantity.
                Assert.Equal("", b.OnUi(() => Backend.Find(w, "txtEingabe").Text));
                b.Press(w, "btnAr");
                // Key ten with an empty entry sends quantity 00000000 after its code.
                Assert.Equal(new[] { "PBTXTNR10", "+|00000000|" }, b.Answer());
            }
        }

        [Fact]
        public void ScaleReadsAndIsConfirmed()
        {
            using (Backend b = new Backend().StartHere())
            {
                Open(b);
                // A status before any weighing is cancelled.
                b.Send("SHOW-DBOXWAAGESTATUS", "Waage wird gelesen");
                // No window opens for this status, which answers C by itself.
                Assert.Equal(new[] { "C" }, b.Answer());
                b.Send("SHOW-DBOXWAAGE", "Schnitzel");
                DboxWaage waage = b.Dialog<DboxWaage>();
                b.Click(waage, "btnOK");
                Assert.Equal(new[] { "OK" }, b.Answer());
                b.Send("SHOW-DBOXWAAGESTATUS", "Waage wird gelesen");
                // A later status reuses the open scale window rather than opening a new one.
                Assert.Same(waage, b.Dialog<DboxWaage>());
                b.Send("SHOW-DBOXWAAGEGELESEN", "1250|1813");
                // 1250 shows as 1,250 kg and 1813 as 18,13, the weight with three decimals and the
                // price with two.
                Backend.Wait(() => b.OnUi(() => Backend.Find(waage, "lblStatus").Text == "1,250 kg" + Environment.NewLine + "18,13"));
                b.Click(waage, "btnOK");
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }

        [Fact]
        public void PositionsReachTheWindowAgainAfterADialogOverIt()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("REFRESH-TISCH", Position("00001", "Cola 0,3", 2, 280));
                DboxBonieren w = Open(b);
                b.Send("SHOW-DBOX3BUTTONS", "Bon drucken?|Ja|Nein|");
                b.Click(b.Dialog<frmShow3Buttons>(), "btn1");
                Assert.Equal(new[] { "OK", "1|" }, b.Answer());
                // After a dialog over the order window has been answered, the window still books.
                b.Press(w, x => "102".Equals(x.Tag));
                Assert.Equal("BONIERUNG", b.Answer()[0]);
                // Refreshed positions still reach the window after that dialog.
                Refreshed(b, w, Position("00001", "Cola 0,3", 2, 280), Position("00002", "Apfelsaft 0,3", 1, 260));
                Assert.Equal(new[] { "Cola 0,3", "Apfelsaft 0,3" }, Rows(b, w));
            }
        }

        [Fact]
        public void DiscountOnThePosition()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("REFRESH-TISCH", Position("00001", "Cola 0,3", 2, 280));
                DboxBonieren w = Open(b);
                b.Press(w, "btnRabatt");
                // Discount answers its code and caption, then the chosen row, here the only one.
                Assert.Equal(new[] { "PBTXTNR09|Rabatt", "01|" }, b.Answer());
                b.Send("SHOW-DBOXRABATT", "Cola 0,3");
                frmShowDboxRabatt rabatt = b.Dialog<frmShowDboxRabatt>();
                b.Type(rabatt, "10");
                b.Click(rabatt, "btnOK");
                // The typed discount 10 answers 10|.
                Assert.Equal(new[] { "OK", "10|" }, b.Answer());
            }
        }

        [Fact]
        public void SideDishesFromTheBackEndAndByTheKey()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                // The back end's fixed side dishes are booked as side dishes, whatever the section.
                b.Send("SHOW-DBOXBEILAGEN", "302|Reis||300");
                b.Press(w, x => "302".Equals(x.Tag));
                // Button 302 books in section BEIL although section GETR is open.
                Assert.Equal(new[] { "BONIERUNG", "+|00001000|0000000000302||BEIL|" }, b.Answer());
                Refreshed(b, w, Position("00001", "Reis", 1, 300));
                b.Press(w, "btnBeilagen");
                // The side-dish key asks for BEIL's prices the way a section does.
                Assert.Equal(new[] { "PREISE?", "BEIL|" }, b.Answer());
                b.Send("REFRESH-DBOXPREISE", "350|300");
                // With a position chosen (the last one), the side dish belongs to it.
                b.Press(w, x => "301".Equals(x.Tag));
                // The booking carries position 00001 and section BEIL.
                Assert.Equal(new[] { "BONIERUNG", "+|00001000|0000000000301|00001|BEIL|" }, b.Answer());
            }
        }

        [Fact]
        public void ProgramsAnArticle()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                b.Press(w, "btnPGM");
                // PGM answers only its code and caption.
                Assert.Equal(new[] { "PBTXTNR24|PGM" }, b.Answer());
                // An empty refresh waits for a table with no positions and an idle window.
                Refreshed(b, w);
                b.Press(w, x => "101".Equals(x.Tag));
                Assert.Equal(new[] { "BONIERUNG", "+|00001000|0000000000101||GETR|" }, b.Answer());
                // After the booking, the back end sends the article's programming data.
                b.Send("SHOW-DBOXPGM", "Cola 0,3|0|0|280|280|0|0|0|0|0|0|0|1");
                DboxPGMArtikel pgm = b.Dialog<DboxPGMArtikel>();
                b.OnUi(() => Backend.Find(pgm, "txtText").Text = "Cola 0,4");
                // btnC clears the price before 3, comma and 1 enter 3,10.
                b.Click(pgm, "btnC");
                b.Type(pgm, "3");
                b.Click(pgm, "btnKomma");
                b.Type(pgm, "1");
                b.Click(pgm, "btnOK");
                // The new text replaces the old, the first price 280 becomes 310, and the second
                // price stays 280.
                Assert.Equal(new[] { "OK", "Cola 0,4|0|0|310|280|0|0|0|0|0|0|0|" }, b.Answer());
                // The article button takes the new caption and price some time later.
                Backend.Wait(() => b.OnUi(() => Backend.Buttons(w).Any(x => "101".Equals(x.Tag) && x.Text == "Cola 0,4" + Environment.NewLine + "3,10")));
            }
        }

        [Fact]
        public void SplitsAQuantityFromThePositionEditor()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("REFRESH-TISCH", Position("00001", "Cola 0,3", 2, 280));
                DboxBonieren w = Open(b);
                b.Press(w, "btnEdit");
                // Edit answers its code and caption, then the chosen row.
                Assert.Equal(new[] { "PBTXTNR11|Edit", "01|" }, b.Answer());
                b.Send("SHOW-DBOXAENDERUNG", "11111111|2,80|Preis||+|00002000|280|Cola 0,3|0");
                // The change data shows the edit panel inside the order window instead of a new
                // form.
                Backend.Wait(() => b.OnUi(() => Backend.Find(w, "pnEdit").Visible));
                b.Press(w, "btnEditSplitten");
                Assert.Equal(new[] { "SPLITTEN" }, b.Answer());
                b.Send("SHOW-DBOXMENGESPLITTEN", "Cola 0,3");
                DboxMengeSplitten menge = b.Dialog<DboxMengeSplitten>();
                b.Type(menge, "1");
                b.Click(menge, "btnOK");
                // Splitting off one piece answers 00001000.
                Assert.Equal(new[] { "OK", "00001000|" }, b.Answer());
            }
        }

        [Fact]
        public void SplitsTheBill()
        {
            using (Backend b = new Backend().StartHere())
            {
                Open(b);
                // Two split lines, 2 × 280 for the first and 1 × 500 for the second, give the
                // total 1060 carried on each line.
                b.Send("REFRESH-SPLITT1", "00001|+|0002|101|Cola 0,3|280|N|+|1060", "00002|+|0001|201|Schnitzel|500|N|+|1060");
                b.Send("SHOW-DBOXRECHNUNGTEILEN");
                frmRechnungTeilen teilen = b.Dialog<frmRechnungTeilen>();
                b.OnUi(() => ((ListView)Backend.Find(teilen, "lstTisch")).Items.Cast<ListViewItem>().First(i => "00001".Equals(i.Tag)).Selected = true);
                b.Press(teilen, "btnRechts");
                // Moving position 00001 moves one piece, so the table keeps 1060 − 280 = 780 and
                // the new bill has 280.
                Backend.Wait(() => b.OnUi(() => Backend.Find(teilen, "lblSummen").Text == "Tisch 7,80      Neue Rechnung 2,80"));
                b.Click(teilen, "btnOK");
                // The answer names the moved position and its quantity as 00001|0001, without a
                // trailing separator.
                Assert.Equal(new[] { "OK", "00001|0001" }, b.Answer());
            }
        }

        [Fact]
        public void SplitBillPagesDownToTheLastPage()
        {
            using (Backend b = new Backend().StartHere())
            {
                Open(b);
                // Twenty positions, tagged 00001 to 00020.
                b.Send(new[] { "REFRESH-SPLITT1" }.Concat(Enumerable.Range(1, 20).Select(i => i.ToString("D5") + "|+|0001|101|Cola " + i + "|280|N|+|5600")).ToArray());
                b.Send("SHOW-DBOXRECHNUNGTEILEN");
                frmRechnungTeilen teilen = b.Dialog<frmRechnungTeilen>();
                ListView lst = (ListView)Backend.Find(teilen, "lstTisch");
                Func<string> last = () => b.OnUi(() => (string)lst.Items[lst.Items.Count - 1].Tag);
                // The list opens on the page that ends with the last position.
                Assert.Equal("00020", last());
                // Two pages up lead to a page ending at 00008; one page down ends at 00012, and
                // another returns to 00020, the list's end.
                b.Click(teilen, "btnAuf", "btnAuf");
                Backend.Wait(() => last() == "00008");
                b.Click(teilen, "btnAb");
                Backend.Wait(() => last() == "00012");
                b.Click(teilen, "btnAb");
                Backend.Wait(() => last() == "00020");
            }
        }

        [Fact]
        public void ShowsProductInfo()
        {
            using (Backend b = new Backend().StartHere())
            {
                DboxBonieren w = Open(b);
                b.Press(w, "btnProduktInfo");
                Assert.Equal(new[] { "PBTXTNR28|Produktinfo" }, b.Answer());
                b.Send("SHOW-DBOXPRODUKTINFO", "101|Enthält Koffein");
                frmProduktInfo info = b.Dialog<frmProduktInfo>();
                string text = b.OnUi(() => Backend.Find(info, "lblInfo").Text);
                // The info lines are the article number and name, the unit, two prices, and then
                // the back end's text.
                Assert.Equal(new[] { "Artikel 101 Cola 0,3", "Einheit: Stk", "Preis 1: 2,80", "Preis 2: 2,80", "Enthält Koffein" }, text.Split(new[] { Environment.NewLine }, StringSplitOptions.None));
                b.Click(info, "btnClose");
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }

        [Fact]
        public void HandsTheTableToAnotherWaiter()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXTISCHUEBERGABE", "12");
                DboxBedienerTischUebergabe d = b.Dialog<DboxBedienerTischUebergabe>();
                // 7 goes to the field that has focus when the dialog opens.
                b.Type(d, "7");
                // The back end puts the cursor in the table field.
                b.Send("SHOW-DBOXTISCHUEBERGABE", "TISCH");
                // The focus moves some time after the instruction, so the test polls for txtTisch.
                Backend.Wait(() => b.OnUi(() => d.ActiveControl != null && d.ActiveControl.Name == "txtTisch"));
                b.Click(d, "btnC");
                b.Type(d, "14");
                b.Click(d, "btnOK");
                // The answer holds both fields, 7 and then 14.
                Assert.Equal(new[] { "OK", "7|14|" }, b.Answer());
            }
        }
    }
}
