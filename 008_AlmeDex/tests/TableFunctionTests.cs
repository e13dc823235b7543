/*
 * Drives the table-function, splitting, room and message dialogs, with the test acting as the back
 * end. Each step sends a command with its lines, waits on the UI for the effect, and checks the
 * answer lines. Three helpers work on named controls: Press clicks on the UI thread, Select marks
 * a list row, and Rows flattens a list view into strings for comparing. The message test sets the
 * X input focus itself through libX11 before pressing on-screen keys.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// The table functions, splitting and moving a table, rooms and messages, each from the
    /// front-end's start (in this process) with the test as the back end.
    /// </summary>
    public class TableFunctionTests
    {
        /// <summary>Presses a button of a dialog that stays open after answering.</summary>
        static void Press(Backend b, Form f, string name)
        {
            // Unlike Backend.Click, the click is made directly with PerformClick inside OnUi.
            b.OnUi(() => { ((Button)Backend.Find(f, name)).PerformClick(); return true; });
        }

        static void Select(Backend b, Form f, string list, int row)
        {
            // Selecting a row can produce an answer by itself, as the split lists show, so callers
            // read Answer right after it where needed.
            b.OnUi(() => ((ListView)Backend.Find(f, list)).Items[row].Selected = true);
        }

        static string[] Rows(Backend b, Form f, string list)
        {
            // Joins the text of every sub-item of a row with single spaces, so a row reads like "3
            // Cola 0,3 2,80".
            return b.OnUi(() => ((ListView)Backend.Find(f, list)).Items.Cast<ListViewItem>()
                .Select(i => string.Join(" ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray());
        }

        [Fact]
        public void TableFunctionsShowTheReceiptStatusAndTheirList()
        {
            using (Backend b = new Backend().StartHere())
            {
                // Line two holds the title and the function names split by '|'. Pressing btn1
                // answers "1|".
                b.Send("SHOW-DBOXTISCHFUNKTIONEN", "Tisch 12|Bonstatus|Splitten|Nachricht");
                DboxFunktionen f = b.Dialog<DboxFunktionen>();
                Press(b, f, "btn1");
                Assert.Equal(new[] { "OK", "1|" }, b.Answer());

                b.Send("SHOW-DBOXBONSTATUS", "Bon 1: 2 Cola gedruckt|Bon 2: offen");
                // The receipt status arrives after the answer, so the test waits for IsBonst
                // before reading the label. There, each '|'-separated part becomes its own line.
                Backend.Wait(() => b.OnUi(() => f.IsBonst));
                Assert.Equal("Bon 1: 2 Cola gedruckt" + Environment.NewLine + "Bon 2: offen", b.OnUi(() => Backend.Find(f, "lblBonstatus").Text));
                // The functions again while they are open: the same window, its status cleared.
                b.Send("SHOW-DBOXTISCHFUNKTIONEN", "Tisch 12|Bonstatus|Splitten|Nachricht");
                Backend.Wait(() => b.OnUi(() => !f.IsBonst));
                Assert.Same(f, b.Dialog<DboxFunktionen>());

                b.Send("SHOW-DBOXZLDISP", "Kellner 1|Umsatz|+|12345");
                DboxZlDisp list = b.Dialog<DboxZlDisp>();
                // 12345 is shown as 123.45 formatted with "F" in the current culture, so the
                // expected row does not depend on the decimal separator.
                Assert.Equal(new[] { "Kellner 1 Umsatz +" + 123.45.ToString("F") }, Rows(b, list, "lstZlDisp"));
                b.Click(list, "btnClose");
                Assert.Equal(new[] { "C" }, b.Answer());
                b.Click(f, "btnClose");
                Assert.Equal(new[] { "C" }, b.Answer());
                // Closing the functions answers "C" and leaves IsClosed set.
                Assert.True(f.IsClosed);
            }
        }

        [Fact]
        public void SplittingMovesTheLinesTheBackEndSendsAndTheSplitPartGoesToAnotherTable()
        {
            using (Backend b = new Backend().StartHere())
            {
                // In the shown rows, the third field 0003 becomes the quantity 3 and the sixth
                // field 0280 becomes 2,80. The first field, 0001, is what a selected row answers.
                b.Send("REFRESH-SPLITT1", "0001|+|0003|101|Cola 0,3|0280|1|+|1450", "0002|+|0001|201|Schnitzel|1450|1|+|1450");
                b.Send("SHOW-DBOXSPLITT", "Tisch 12");
                DboxSplitten s = b.Dialog<DboxSplitten>();
                Assert.Equal(new[] { "3 Cola 0,3 2,80", "1 Schnitzel 14,50" }, Rows(b, s, "lstTisch1"));
                Select(b, s, "lstTisch1", 0);
                // Selecting a row of the first list answers "SPLITT1" and that row's first field.
                Assert.Equal(new[] { "SPLITT1", "0001|" }, b.Answer());
                // Until the back end is done (SPLITT again), a touch is not handed on.
                Select(b, s, "lstTisch1", 1);
                b.Send("UPD1", "0001|+|0002|101|Cola 0,3|0280|1|+|1170");
                b.Send("INS2", "0001|+|0001|101|Cola 0,3|0280|1|+|280");
                b.Send("SHOW-DBOXSPLITT", "Tisch 12");
                Backend.Wait(() => b.OnUi(() => ((ListView)Backend.Find(s, "lstTisch1")).SelectedItems.Count == 0));
                b.Send("DEL1", "0002");
                Backend.Wait(() => Rows(b, s, "lstTisch1").Length == 1);
                Assert.Equal(new[] { "2 Cola 0,3 2,80" }, Rows(b, s, "lstTisch1"));
                Assert.Equal(new[] { "1 Cola 0,3 2,80" }, Rows(b, s, "lstTisch2"));
                Select(b, s, "lstTisch2", 0);
                // A row of the second list answers "SPLITT2" instead.
                Assert.Equal(new[] { "SPLITT2", "0001|" }, b.Answer());

                b.Send("SHOW-TISCH", "von Tisch 12");
                DboxTischUmbuchen umbuchen = b.Dialog<DboxTischUmbuchen>();
                // The move dialog shows the command's line two in lblInfo, and the typed "15" is
                // answered as "15|".
                Assert.Equal("von Tisch 12", b.OnUi(() => Backend.Find(umbuchen, "lblInfo").Text));
                b.Type(umbuchen, "15");
                b.Click(umbuchen, "btnOK");
                Assert.Equal(new[] { "OK", "15|" }, b.Answer());
                b.Click(s, "btnOK");
                // OK on the split dialog answers just "OK", with no line of its own.
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }

        [Fact]
        public void RoomIsChosenFromTheRoomListTheBackEndRefreshed()
        {
            using (Backend b = new Backend().StartHere())
            {
                // In each line, the name comes first, then the room, then two yyMMdd dates. The
                // list shows the room first and the dates as dd.MM.yyyy, so 250101 becomes
                // 01.01.2025.
                b.Send("REFRESH-GANAMEZI", "Maier Anna|12|250101|250110|0000", "Gruber Eva|21|250103|250111|0000");
                b.Send("SHOW-DBOXZIMMER");
                DboxZimmer zimmer = b.Dialog<DboxZimmer>();
                Assert.Equal(new[] { "12 Maier Anna 01.01.2025 10.01.2025", "21 Gruber Eva 03.01.2025 11.01.2025" }, Rows(b, zimmer, "lstZimmer"));
                Select(b, zimmer, "lstZimmer", 1);
                b.Click(zimmer, "btnOK");
                // Choosing row 1 answers its room number, 21.
                Assert.Equal(new[] { "OK", "21|" }, b.Answer());

                b.Send("SHOW-DBOXZIMMER");
                // A second show reuses the open room dialog, and cancelling it answers "C".
                Assert.Same(zimmer, b.Dialog<DboxZimmer>());
                b.Click(zimmer, "btnCancel");
                Assert.Equal(new[] { "C" }, b.Answer());
            }
        }

        [DllImport("libX11")]
        static extern IntPtr XOpenDisplay(IntPtr name);

        [DllImport("libX11")]
        static extern int XSetInputFocus(IntPtr display, IntPtr window, int revertTo, IntPtr time);

        [DllImport("libX11")]
        static extern int XCloseDisplay(IntPtr display);

        [Fact]
        public void MessageIsReceivedAndOneIsSentWithTheOnScreenKeyboard()
        {
            using (Backend b = new Backend().StartHere())
            {
                // Each message is a line of its own, and the dialog shows them joined by newlines.
                b.Send("SHOW-DBOXMESSAGEEMPFANGEN", "251215 12 05 Küche: Tisch 12 fertig", "251215 12 07 Chef: Terrasse decken");
                frmShowMessageBox box = b.Dialog<frmShowMessageBox>();
                Assert.Equal("251215 12 05 Küche: Tisch 12 fertig" + Environment.NewLine + "251215 12 07 Chef: Terrasse decken", b.OnUi(() => Backend.Find(box, "lblMessage").Text));
                b.Click(box, "btnOK");
                Assert.Equal(new[] { "OK" }, b.Answer());

                // Each operator line is a code and a name. Row 0 is K1 Anna, which both checks
                // below rely on.
                b.Send("SHOW-DBOXMESSAGESENDEN", "K1|Anna", "K2|Bert");
                DboxMessageSenden senden = b.Dialog<DboxMessageSenden>();
                Select(b, senden, "lstBediener", 0);
                // The keys go to the focused window, which a window manager would set.
                IntPtr display = XOpenDisplay(IntPtr.Zero);
                XSetInputFocus(display, b.OnUi(() => senden.Handle), 1, IntPtr.Zero);
                XCloseDisplay(display);
                Control keyboard = Backend.Find(senden, "keyboard");
                foreach (string key in new[] { "h", "a", "l", "l", "o", "Enter" })
                    b.OnUi(() => { keyboard.Controls.OfType<Button>().First(k => k.Text == key).PerformClick(); Application.DoEvents(); return true; });
                string log = Path.Combine(b.Dir, "messages.log");
                // The lambda gives null until messages.log exists and then gives its text, read as
                // code page 1252; Wait returns that text.
                string line = Backend.Wait(() => File.Exists(log) ? File.ReadAllText(log, Encoding.GetEncoding(1252)) : null);
                Assert.EndsWith(" Anna hallo" + Environment.NewLine, line);
                // The file named after code K1 holds the same text as the log.
                Assert.Equal(line, File.ReadAllText(Path.Combine(b.Dir, "messageK1.txt"), Encoding.GetEncoding(1252)));
                b.Click(senden, "btnCancel");
                // Cancelling after sending answers "OK", not "C".
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }
    }
}
