/*
 * Drives the front end's login and message dialogs from its in-process start, with each test
 * acting as the back end. Send passes an instruction, Dialog fetches the form it opens, Type and
 * Click act on that form as a waiter would, and Answer reads the reply lines that must follow.
 * Each step checks its reply before the next instruction is sent. The one exception is a test that
 * sends an instruction into an open dialog on purpose.
 */
using System.Linq;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// The login and message jobs, each from the front-end's start (in this process) with the test
    /// as the back end, answering the dialogs as a waiter would.
    /// </summary>
    public class FrontEndTests
    {
        // Login data: flags, no key lock, port fields, day date 15.03.2025, day change 04:00.
        const string Anmeldung = "00|||||||||250315|0|0400";

        [Fact]
        public void WaiterLogsInByCode_MessagesWithTheButtonsAskedAndCancel()
        {
            // Each test starts its own front end inside this process before sending anything.
            using (Backend b = new Backend().StartHere())
            {
                // Without a key lock, the login data opens the code dialog.
                b.Send("SHOW-DBOXANMELDUNG", Anmeldung);
                DBoxCode code = b.Dialog<DBoxCode>();
                b.Type(code, "1234");
                b.Click(code, "btnOK");
                // The answer is two lines: OK, then the typed code with a trailing separator, so
                // 1234 becomes 1234|.
                Assert.Equal(new[] { "OK", "1234|" }, b.Answer());

                // The field before the separator is the button set as a number, where 0 is
                // MessageBoxButtons.OK, and the rest is the text shown.
                b.Send("SHOW-MBOX", "0|Code falsch");
                frmShowMessageBox box = b.Dialog<frmShowMessageBox>();
                Assert.Equal("Code falsch", b.OnUi(() => Backend.Find(box, "lblMessage").Text));
                b.Click(box, "btnOK");
                // A plain OK box answers a single OK line, with no data line.
                Assert.Equal(new[] { "OK" }, b.Answer());

                // A box offers the buttons asked and answers the one chosen.
                b.Send("SHOW-MBOX", (int)MessageBoxButtons.YesNo + "|Tagesabschluss jetzt?");
                box = b.Dialog<frmShowMessageBox>();
                // Captions are German, so YesNo shows Ja and Nein in that order.
                Assert.Equal(new[] { "Ja", "Nein" }, b.OnUi(() => Backend.Buttons(box).Select(x => x.Text).ToArray()));
                b.Click(box, "btnNo");
                Assert.Equal(new[] { "N" }, b.Answer());

                b.Send("SHOW-DBOXANMELDUNG", Anmeldung);
                // Cancel answers only C, without a code line.
                b.Click(b.Dialog<DBoxCode>(), "btnCancel");
                Assert.Equal(new[] { "C" }, b.Answer());
            }
        }

        [Fact]
        public void ChefLogsInAndSeesHisList()
        {
            using (Backend b = new Backend().StartHere())
            {
                // The chef's login has its own dialog and is sent without login data.
                b.Send("SHOW-DBOXCHEF");
                DBoxCodeChef chef = b.Dialog<DBoxCodeChef>();
                b.Type(chef, "99");
                b.Click(chef, "btnOK");
                Assert.Equal(new[] { "OK", "99|" }, b.Answer());

                // Each row is name, kind, sign and an amount in cents.
                b.Send("SHOW-DBOXZLDISP", "Kellner 1|Umsatz|+|12345", "Kellner 2|Storno|-|500");
                DboxZlDisp list = b.Dialog<DboxZlDisp>();
                string[] rows = b.OnUi(() => ((ListView)Backend.Find(list, "lstZlDisp")).Items.Cast<ListViewItem>()
                    .Select(i => string.Join(" ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray());
                // Amounts are shown after their sign with two decimals in the current culture, so
                // 12345 becomes +123.45 and 500 becomes -5.00, each with the culture's separator.
                Assert.Equal(new[] { "Kellner 1 Umsatz +" + 123.45.ToString("F"), "Kellner 2 Storno -" + 5.0.ToString("F") }, rows);
                b.Click(list, "btnClose");
                // Closing the list answers C.
                Assert.Equal(new[] { "C" }, b.Answer());
            }
        }

        [Fact]
        public void MessageBoxAnswersEachButton()
        {
            using (Backend b = new Backend().StartHere())
            {
                // Abort shares Cancel's C and Ignore shares OK's OK, while Retry alone answers R.
                var cases = new[] {
                    new { Buttons = MessageBoxButtons.YesNoCancel, Button = "btnYes", Answer = "Y" },
                    new { Buttons = MessageBoxButtons.YesNoCancel, Button = "btnNo", Answer = "N" },
                    new { Buttons = MessageBoxButtons.YesNoCancel, Button = "btnCancel", Answer = "C" },
                    new { Buttons = MessageBoxButtons.AbortRetryIgnore, Button = "btnAbort", Answer = "C" },
                    new { Buttons = MessageBoxButtons.AbortRetryIgnore, Button = "btnRetry", Answer = "R" },
                    new { Buttons = MessageBoxButtons.AbortRetryIgnore, Button = "btnIgnore", Answer = "OK" },
                    new { Buttons = MessageBoxButtons.OK, Button = "btnOK", Answer = "OK" } };
                // All cases reuse one front end, and each box is answered before the next one is
                // sent.
                foreach (var c in cases)
                {
                    b.Send("SHOW-MBOX", (int)c.Buttons + "|Tisch 12 abschließen?");
                    b.Click(b.Dialog<frmShowMessageBox>(), c.Button);
                    Assert.Equal(new[] { c.Answer }, b.Answer());
                }
            }
        }

        [Fact]
        public void ThreeButtonBoxAnswersTheButtonsNumber()
        {
            using (Backend b = new Backend().StartHere())
            {
                // The empty third caption leaves btn3 hidden, as the next check expects.
                b.Send("SHOW-DBOX3BUTTONS", "Rechnung drucken?|Ja|Nein|");
                frmShow3Buttons box = b.Dialog<frmShow3Buttons>();
                Assert.False(b.OnUi(() => Backend.Find(box, "btn3").Visible));
                // An instruction that comes while the box is open is handled inside it.
                b.Send("SHOW-MBOX", "0|Bitte wählen");
                // The inner box is answered first, and its OK arrives before the three-button
                // box's own answer.
                b.Click(b.Dialog<frmShowMessageBox>(), "btnOK");
                Assert.Equal(new[] { "OK" }, b.Answer());
                b.Click(box, "btn2");
                // btn2 answers OK, then its number as 2|.
                Assert.Equal(new[] { "OK", "2|" }, b.Answer());
            }
        }

        [Fact]
        public void RetrievalBoxShowsTheRoomsGuest()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXRETRZI");
                frmShowDboxRetr zimmer = b.Dialog<frmShowDboxRetr>();
                b.Type(zimmer, "14");
                // The guest name appears some time after typing, so the test polls for it rather
                // than reading it once.
                Backend.Wait(() => b.OnUi(() => Backend.Find(zimmer, "lblInfo").Text == "Huber Josef"));
                b.Click(zimmer, "btnOK");
                Assert.Equal(new[] { "OK", "14|" }, b.Answer());

                // SHOW-DBOXRETR opens the same form holding the sent value, which OK returns
                // untyped as 77|.
                b.Send("SHOW-DBOXRETR", "77");
                frmShowDboxRetr retr = b.Dialog<frmShowDboxRetr>();
                b.Click(retr, "btnOK");
                Assert.Equal(new[] { "OK", "77|" }, b.Answer());
            }
        }

        [Fact]
        public void MessageBoxAfterAClosedDialogIsShownAndAnswered()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXRETRZI");
                frmShowDboxRetr zimmer = b.Dialog<frmShowDboxRetr>();
                b.Type(zimmer, "99");
                b.Click(zimmer, "btnOK");
                Assert.Equal(new[] { "OK", "99|" }, b.Answer());

                // A message box sent right after the room dialog closed must still open and be
                // answered.
                b.Send("SHOW-MBOX", "0|Zimmer 99 ist nicht belegt");
                b.Click(b.Dialog<frmShowMessageBox>(), "btnOK");
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }
    }
}
