/*
 * Drives the bill-correction dialog and the guest list through whole exchanges. Each test starts a
 * Backend, sends commands with their lines, presses buttons or fills controls on the UI thread,
 * and checks the answer lines the dialogs return. The order of Send, Click and Answer within a
 * test matters: a list is only filled after its REFRESH command, and a choice is only answered
 * after a row is selected. One test writes param.ini before starting, so that its guest search
 * goes to the PSQL guest file.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// Bill correction and the guest file, from the front-end's start with the test as the back end:
    /// a bill rebooked by period and by guest, the screen report of a bill, the guest search shown
    /// again, a guest searched by name on the PSQL guest file.
    /// </summary>
    public class RekorrTests
    {
        /// <summary>
        /// Two bills as REFRESH-DBOXREDISP sends them, with fields split by '|'. The first field is
        /// what a chosen row answers (row 1 gives "1002|"), and the second is a date in the same
        /// yyMMdd form as the period dates.
        /// </summary>
        static readonly string[] Rechnungen = { "1001|250310|12|Huber|4590", "1002|250312|7|Maier|12350" };

        /// <summary>
        /// Opens the bill dialog, checks the single "OK" answer to the show command and only then
        /// hands back the dialog, so every test starts from the same answered state.
        /// </summary>
        static DBoxRekorr OpenRekorr(Backend b)
        {
            b.Send("SHOW-DBOXREDISP");
            Assert.Equal(new[] { "OK" }, b.Answer());
            return b.Dialog<DBoxRekorr>();
        }

        /// <summary>
        /// Only marks the row as selected, on the UI thread; the answer comes later, from the
        /// button the test clicks.
        /// </summary>
        static void Choose(Backend b, Form f, string list, int row)
        {
            b.OnUi(() => ((ListView)Backend.Find(f, list)).Items[row].Selected = true);
        }

        [Fact]
        public void BillOfAPeriodIsRebookedOntoATable()
        {
            using (Backend b = new Backend().StartHere())
            {
                DBoxRekorr rekorr = OpenRekorr(b);
                // The period button answers "DATUM" and the bill dialog is used again afterwards,
                // which is why staysOpen is true.
                b.Click(rekorr, "btnZeitraum");
                Assert.Equal(new[] { "DATUM" }, b.Answer(staysOpen: true));

                // The fields of line two are split by '|'. The from and to dates 250301 and 250315
                // come back unchanged as "250301|250315|" when OK is pressed without typing.
                b.Send("SHOWDBOXZDAT", "1|250315|250301|250315|Rechnungen vom - bis");
                b.Click(b.Dialog<frmShowDboxZDat>(), "btnOK");
                Assert.Equal(new[] { "OK", "250301|250315|" }, b.Answer());

                b.Send("RETOURDAT", "250301|250315");
                // The bill rows follow the command as further lines. The wait is needed because
                // the list is filled asynchronously; it ends once both rows are in.
                b.Send(new[] { "REFRESH-DBOXREDISP" }.Concat(Rechnungen).ToArray());
                Backend.Wait(() => b.OnUi(() => ((ListView)Backend.Find(rekorr, "lstAuswahl")).Items.Count == 2));
                // 250301 and 250315 are read as 1 and 15 March 2025 and shown in the current
                // culture's short date form, joined by " - ". The expected text is built the same
                // way so that it matches on any culture.
                Assert.Equal(new System.DateTime(2025, 3, 1).ToShortDateString() + " - " + new System.DateTime(2025, 3, 15).ToShortDateString(),
                    b.OnUi(() => Backend.Find(rekorr, "lblZeitraum").Text));
                Choose(b, rekorr, "lstAuswahl", 1);
                b.Click(rekorr, "btnOK");
                Assert.Equal(new[] { "OK", "1002|" }, b.Answer(staysOpen: true));

                // Typed over, the preset table shown selected is replaced.
                b.Send("SHOW-DBOXTIREKORR", "21");
                DboxTiRekorr tisch = b.Dialog<DboxTiRekorr>();
                b.Type(tisch, "15");
                b.Click(tisch, "btnOK");
                Assert.Equal(new[] { "OK", "15|" }, b.Answer());
                // Cancelling the bill dialog answers only "C".
                b.Click(rekorr, "btnCancel");
                Assert.Equal(new[] { "C" }, b.Answer());
            }
        }

        [Fact]
        public void HalfTypedYearIsRefused()
        {
            using (Backend b = new Backend().StartHere())
            {
                DBoxRekorr rekorr = OpenRekorr(b);
                b.Click(rekorr, "btnZeitraum");
                Assert.Equal(new[] { "DATUM" }, b.Answer(staysOpen: true));
                b.Send("SHOWDBOXZDAT", "1|250315|250301|250315|Rechnungen vom - bis");
                frmShowDboxZDat z = b.Dialog<frmShowDboxZDat>();
                // A two-digit year is put into the masked date box, and OK must not accept it.
                b.OnUi(() => Backend.Find(z, "mskDatum").Text = "15.03.25");
                b.Click(z, "btnOK");
                // The refusal shows a system message box, which has to be dealt with before the
                // folder can be checked.
                b.SystemMessageBox();
                // The check is that no maske-code001.txt appears in the back end's folder after
                // the refusal.
                Assert.False(File.Exists(Path.Combine(b.Dir, "maske-code001.txt")));
            }
        }

        [Fact]
        public void BillOfAGuestFromTheGuestFileIsRebooked()
        {
            using (Backend b = new Backend().StartHere())
            {
                DBoxRekorr rekorr = OpenRekorr(b);
                // The guest button opens the guest list directly, with no show command from the
                // test.
                b.Click(rekorr, "btnGast");
                DboxGaDisp gaeste = b.Dialog<DboxGaDisp>();
                // The lowercase "mai" is expected to find MAIER001, so the search must match
                // regardless of case.
                b.OnUi(() => Backend.Find(gaeste, "txtSuche").Text = "mai");
                b.Click(gaeste, "btnSuchen");
                Backend.Wait(() => b.OnUi(() => ((ListView)Backend.Find(gaeste, "lstGaeste")).Items.Count == 1));
                Choose(b, gaeste, "lstGaeste", 0);
                b.Click(gaeste, "btnOK");
                // Choosing a guest answers "GAST" and the guest's short name, and the bill dialog
                // stays in use for the rest of the test.
                Assert.Equal(new[] { "GAST", "MAIER001|" }, b.Answer());

                b.Send("GAKURZ", "MAIER001");
                b.Send("REFRESH-DBOXREDISP", Rechnungen[1]);
                Backend.Wait(() => b.OnUi(() => ((ListView)Backend.Find(rekorr, "lstAuswahl")).Items.Count == 1));
                // After GAKURZ the label names the guest, and the refresh carries only that
                // guest's bill.
                Assert.Equal("Gast: MAIER001", b.OnUi(() => Backend.Find(rekorr, "lblGast").Text));
                Choose(b, rekorr, "lstAuswahl", 0);
                b.Click(rekorr, "btnOK");
                Assert.Equal(new[] { "OK", "1002|" }, b.Answer(staysOpen: true));
            }
        }

        [Fact]
        public void ScreenReportOfABillGoesToTheReportEngine()
        {
            using (Backend b = new Backend().StartHere())
            {
                DBoxRekorr rekorr = OpenRekorr(b);
                b.Send(new[] { "REFRESH-DBOXREDISP" }.Concat(Rechnungen).ToArray());
                Backend.Wait(() => b.OnUi(() => ((ListView)Backend.Find(rekorr, "lstAuswahl")).Items.Count == 2));
                Choose(b, rekorr, "lstAuswahl", 0);
                b.Click(rekorr, "btnBildschirm");
                // The screen-report button answers "BILDSCHIRM" and the chosen bill number, which
                // is 1001 for row 0.
                Assert.Equal(new[] { "BILDSCHIRM", "1001|" }, b.Answer(staysOpen: true));

                // The back end has written the report's settings (the example's vbdru001.bew).
                b.Send("BILDSCHIRM");
                // The output file is waited for, since it is written only after the command
                // arrives. Each expected line checks one setting, such as the report file in the
                // back end's folder and a selection formula on bill number 1001.
                string shown = Path.Combine(b.Dir, "crpe32.txt");
                Backend.Wait(() => File.Exists(shown));
                Assert.Equal(new[] { "Report=" + b.Dir + "\\rechnung.rpt", "Title=Rechnung 1001", "Window=0,0,800,600 style 0",
                    "SelectionFormula={KARE.RENR} = 1001", "Formula=Firma='Gasthof Beispiel'" }, File.ReadAllLines(shown));
            }
        }

        [Fact]
        public void GuestSearchShownAgainTakesItsOwnLineTwoAndTheGuestFileAsItIsThen()
        {
            using (Backend b = new Backend().StartHere())
            {
                // Line two "1" belongs to this first show only; the second show sends an empty
                // line two.
                b.Send("SHOW-DBOXGADISP", "1");
                DboxGaDisp gaeste = b.Dialog<DboxGaDisp>();
                ListView lst = (ListView)Backend.Find(gaeste, "lstGaeste");
                b.OnUi(() => Backend.Find(gaeste, "txtSuche").Text = "HUB");
                b.Click(gaeste, "btnSuchen");
                Backend.Wait(() => b.OnUi(() => lst.Items.Count == 1));
                Choose(b, gaeste, "lstGaeste", 0);
                b.Click(gaeste, "btnOK");
                Assert.Equal(new[] { "OK", "HUBER001|" }, b.Answer());

                // A guest is appended to the guest file while the dialog exists, to check that the
                // second show reads the file again.
                File.AppendAllText(Path.Combine(b.Dir, "ga001.txt"), "MOSER001|Eva Moser||Ring 2|A-1010 Wien|0|0\r\n");
                b.Send("SHOW-DBOXGADISP", "");
                // The second show reuses the same dialog instead of opening a new one.
                Assert.Same(gaeste, b.Dialog<DboxGaDisp>());
                // Three rows mean the HUB filter of the first show no longer applies and the
                // appended guest has been read.
                Backend.Wait(() => b.OnUi(() => lst.Items.Count == 3));
                string[] kurz = b.OnUi(() => lst.Items.Cast<ListViewItem>().Select(i => i.Text).ToArray());
                // The rows are sorted before comparing, and the index of MOSER001 is looked up,
                // because the test does not rely on the list's order.
                Assert.Equal(new[] { "HUBER001", "MAIER001", "MOSER001" }, kurz.OrderBy(k => k));
                Choose(b, gaeste, "lstGaeste", System.Array.IndexOf(kurz, "MOSER001"));
                b.Click(gaeste, "btnOK");
                Assert.Equal(new[] { "OK", "MOSER001|" }, b.Answer());
            }
        }

        [Fact]
        public void GuestIsFoundByNameOnThePsqlGuestFileOrNot()
        {
            using (Backend b = new Backend())
            {
                // Unlike the other tests, the settings are written before StartHere, so the front
                // end starts with these SQL settings.
                File.WriteAllLines(Path.Combine(b.Dir, "param.ini"), new[] { "[SQL]", "SQLDB=1", "SQLSERVER=127.0.0.1", "SQLDATENBANK=almedexpvsw;." });
                b.StartHere();
                b.Send("SHOW-DBOXGADISP");
                DboxGaDisp gaeste = b.Dialog<DboxGaDisp>();
                ListView lst = (ListView)Backend.Find(gaeste, "lstGaeste");
                b.OnUi(() => Backend.Find(gaeste, "txtSuche").Text = "xyz");
                b.Click(gaeste, "btnSuchen");
                // An unmatched search leaves the list empty and reports this in lblInfo; the wait
                // is on that text.
                Backend.Wait(() => b.OnUi(() => Backend.Find(gaeste, "lblInfo").Text == "Kein Gast gefunden"));
                Assert.Equal(0, b.OnUi(() => lst.Items.Count));

                b.OnUi(() => Backend.Find(gaeste, "txtSuche").Text = "HUB");
                b.Click(gaeste, "btnSuchen");
                Backend.Wait(() => b.OnUi(() => lst.Items.Count == 1));
                // Sub-item 1 holds the guest's full name as the SQL guest file gives it.
                Assert.Equal("Josef Huber", b.OnUi(() => lst.Items[0].SubItems[1].Text));
                Choose(b, gaeste, "lstGaeste", 0);
                b.Click(gaeste, "btnOK");
                Assert.Equal(new[] { "OK", "HUBER001|" }, b.Answer());
            }
        }
    }
}
