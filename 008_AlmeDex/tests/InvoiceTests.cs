/*
 * Sends the same bill data each time, opens the invoice dialog and checks what each of its buttons
 * answers. Some buttons lead to a follow-up dialog that the test sends as the back end: card types
 * after another payment, address entry after the address button, and a guest file lookup for a
 * collective bill. Each invoice dialog closes on its button, so every step begins with a fresh
 * send.
 */
using System.Linq;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// The invoice and what follows it, from the front-end's start with the test as the back end:
    /// the payment buttons, the card type list, the bill's address and the collective bill.
    /// </summary>
    public class InvoiceTests
    {
        // Switches (all on, no chip reader), guest, retro, table 12.50, amount 45.90, form 1, four payment buttons.
        const string Rechnung = "11111111111101|Josef Huber|77|1250|+|4590|1|Bar|Bankomat|Kreditkarte|Gutschein";

        /// <summary>
        /// Ticks a radio button or check box by name on the UI thread; any control that is not a
        /// RadioButton is cast to CheckBox, so another control type fails that cast.
        /// </summary>
        static void Check(Backend b, Form f, string name)
        {
            b.OnUi(() => Backend.Find(f, name) is RadioButton ? ((RadioButton)Backend.Find(f, name)).Checked = true : ((CheckBox)Backend.Find(f, name)).Checked = true);
        }

        [Fact]
        public void EachPaymentButtonAnswersItsCodeWithFormAndVat()
        {
            using (Backend b = new Backend().StartHere())
            {
                // The second answer line is the form and then the VAT flag: rdForm2 gives 2|0|,
                // chkMwst keeps form 1 from the bill and gives 1|1|, and rdkeinForm gives 0|0|;
                // discount and cancel send no such line.
                var cases = new[] {
                    new { Button = "btnZ1", Check = "rdForm2", Answer = new[] { "ZM1", "2|0|" } },
                    new { Button = "btnZ3", Check = "chkMwst", Answer = new[] { "ZM3", "1|1|" } },
                    new { Button = "btnZimmer", Check = "rdkeinForm", Answer = new[] { "ZIMMER", "0|0|" } },
                    new { Button = "btnIntern", Check = "", Answer = new[] { "KI", "1|0|" } },
                    new { Button = "btnAlleReBar", Check = "", Answer = new[] { "BAR", "1|0|" } },
                    new { Button = "btnRabatt", Check = "", Answer = new[] { "RABATT" } },
                    new { Button = "btnCancel", Check = "", Answer = new[] { "C" } } };
                // The dialog closes on each button, so each case sends the bill again.
                foreach (var c in cases)
                {
                    b.Send("SHOW-DBOXREDRUCK", Rechnung);
                    DboxRechnung rechnung = b.Dialog<DboxRechnung>();
                    // The bill's amount 4590 in cents is shown as 45.90 in the culture's format.
                    Assert.Equal(45.90.ToString("F2"), b.OnUi(() => Backend.Find(rechnung, "lblBetrag").Text));
                    // An empty name leaves the dialog's defaults: form 1 and no VAT.
                    if (c.Check.Length > 0)
                        Check(b, rechnung, c.Check);
                    b.Click(rechnung, c.Button);
                    Assert.Equal(c.Answer, b.Answer());
                }
            }
        }

        [Fact]
        public void CardTypeIsChosenFromTheBackEndsList()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXREDRUCK", Rechnung);
                b.Click(b.Dialog<DboxRechnung>(), "btnAndereZa");
                // Other payment answers ZLG with form and VAT, and the back end then sends the
                // card types.
                Assert.Equal(new[] { "ZLG", "1|0|" }, b.Answer());

                b.Send("SHOW-DBOXHKS", "1|Visa", "2|Mastercard", "3|American Express");
                frmShowDboxHks liste = b.Dialog<frmShowDboxHks>();
                // The row is selected directly before OK, and the second of the three rows answers
                // 2|.
                b.OnUi(() => ((ListView)Backend.Find(liste, "lstAuswahl")).Items[1].Selected = true);
                b.Click(liste, "btnOK");
                Assert.Equal(new[] { "OK", "2|" }, b.Answer());
            }
        }

        [Fact]
        public void BillGoesToTheAddressTyped()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXREDRUCK", Rechnung);
                b.Click(b.Dialog<DboxRechnung>(), "btnAdresse");
                Assert.Equal(new[] { "ADRESSE" }, b.Answer());

                // Address fields are separated by |, and the first and third fields are empty
                // here.
                b.Send("SHOW-DBOXADRESSE", "|Josef Huber||Hauptstraße 1|A-5020 Salzburg");
                frmShowAdresse2 adresse = b.Dialog<frmShowAdresse2>();
                Assert.Equal("Josef Huber", b.OnUi(() => Backend.Find(adresse, "txtName").Text));
                // Filling the empty second name field puts that text in the third place of the
                // answer; the other fields come back unchanged.
                b.OnUi(() => Backend.Find(adresse, "txtName2").Text = "Huber Reisen");
                b.Click(adresse, "btnOK");
                Assert.Equal(new[] { "OK", "|Josef Huber|Huber Reisen|Hauptstraße 1|A-5020 Salzburg|" }, b.Answer());
            }
        }

        [Fact]
        public void CollectiveBillGoesToAGuestWithACollectiveTable()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXREDRUCK", Rechnung);
                b.Click(b.Dialog<DboxRechnung>(), "btnSammelre");
                Assert.Equal(new[] { "SAMMEL", "1|0|" }, b.Answer());

                // Two instructions in a row open the collective bill's address dialog and set its
                // focus, and the form is fetched only after both.
                b.Send("SHOW-DBOXADRESSEGADISPSA");
                b.Send("SETFOCUSADRESSE");
                frmShowAdresse2 adresse = b.Dialog<frmShowAdresse2>();
                // The guest file button opens the guest list over the address dialog.
                b.Click(adresse, "btnGaestekartei");
                DboxGaDisp gaeste = b.Dialog<DboxGaDisp>();
                ListView lst = (ListView)Backend.Find(gaeste, "lstGaeste");
                Assert.Equal(new[] { "HUBER001" }, b.OnUi(() => lst.Items.Cast<ListViewItem>().Select(i => i.Text).ToArray()));
                b.OnUi(() => lst.Items[0].Selected = true);
                b.Click(gaeste, "btnOK");
                // Choosing a guest fills the address fields some time later, so the test polls the
                // name field.
                Backend.Wait(() => b.OnUi(() => Backend.Find(adresse, "txtName").Text == "Josef Huber"));
                b.Click(adresse, "btnOK");
                // The answer starts with the chosen guest's key, followed by that guest's address
                // fields.
                Assert.Equal(new[] { "OK", "HUBER001|Josef Huber||Hauptstraße 1|A-5020 Salzburg|" }, b.Answer());
            }
        }
    }
}
