/*
 * Runs the booking screen of the till: it turns keypad entries, function keys and category buttons
 * into command records written through KassePelrivexFilePCOM.WriteKasseFile for the workstation
 * _MKD.WS, and rebuilds the position list from _MKD.KasseDaten.ListeBonierteArtikel. Article entry
 * takes two steps: the first confirm stores a quantity in lblEingabeOK, and the second books the
 * typed number with that quantity. Busy flags such as isBonierungAktiv, isStornoAktiv, isUpDown,
 * isPreiseRefreshAktiv and isLoading are set when a request is written, and while they are set
 * most handlers here return at once. Of these, DboxBonieren_Load resets only isBonierungAktiv,
 * isUpDown and isStornoAktiv. Category selection and chip reader state are shared through
 * clsVariablen, so a reopened form can restore the last category.
 */
namespace AlmeDex
{
    ///<summary>
    /// Diese Klasse wird für die Bonierfunktion aufgerufen
    /// </summary>
    using System;
    using System.Drawing;
    using System.IO.Ports;
    using System.Windows.Forms;
    using ExtendedTextBox;
    using MouseKeyboardLibrary;
    using System.Collections.Generic;
    using System.Data;
    using Sysbytes.ControlLibrary;
    using System.Management;
    public partial class DboxBonieren : Form
        {
        /// <summary>
        /// Confirm key, also reached by Return in txtEingabe. While eingabeMenge is true, a typed
        /// number is taken as the quantity. Once eingabeMenge is false, the box is read as an
        /// article number and booked with the stored quantity.
        /// </summary>
        private void btnAnzg_Click(object sender, EventArgs e)
        {
            // Nothing is done while CheckCodeMaskeFile returns true for this workstation.
            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS)) return;
            // Any pending booking, cancellation, paging, price refresh, load or chip poll blocks
            // the key, so no second request is written on top of one that is still open.
            if (isBonierungAktiv || isStornoAktiv || isUpDown || isPreiseRefreshAktiv || isLoading || isChipPolling) return;
            decimal eingabe = 0;
            // An empty box puts the entry back into the quantity step.
            if (string.IsNullOrEmpty(txtEingabe.Text))
            {
                ResetMengenEingabe();
            }
            else
            {

                try
                {
                    // If decimal cannot read the text, eingabe stays 0 and these checks are
                    // skipped. The text then reaches double.Parse below, which throws into the
                    // catch when it cannot read it either.
                    if (decimal.TryParse(txtEingabe.Text, out eingabe) && eingabeMenge)
                    {
                        // A number above 999 typed in the quantity step is taken as an article
                        // number. The quantity becomes 1.000 and eingabeMenge is cleared, so the
                        // else branch below books it at once. Typing 4711000, for example, books
                        // matchcode "0000004711000" with menge 1000.
                        if (eingabe > 999)
                        {
                            var decEingabe = 1.000d;
                            lblEingabeOK.Text = $"{decEingabe:F3}";
                            eingabeMenge = false;
                        }
                        // Longer input is refused because the article number is padded to exactly
                        // 13 digits in the booking.
                        if (txtEingabe.Text.Length > 13)
                        {
                            MessageBox.Show("Die eingebene Zahl ist zu groß");
                            ResetMengenEingabe();
                            return;
                        }
                    }
                    if (eingabeMenge)
                    {

                        // A quantity of zero is treated as 1.
                        if (double.Parse(txtEingabe.Text) == 0.0)
                        {
                            txtEingabe.Text = "1"; ;
                        }
                        // The quantity is shown with three decimals, so 2.5 becomes "2.500". The
                        // box is then cleared and switched to decimal input for the article
                        // number.
                        lblEingabeOK.Text = $"{double.Parse(txtEingabe.Text):F3}";
                        txtEingabe.Text = "0";
                        txtEingabe.InputType = ExtTextBox.enmInputType.Decimal;
                        txtEingabe.MaxLength = 13;
                        eingabeMenge = false;
                        txtEingabe.Focus();
                        txtEingabe.SelectionStart = 0;
                        txtEingabe.Select(0, txtEingabe.Text.Length);
                    }
                    else
                    {

                        // Article step: the box goes back to the numeric input type and a
                        // 16-character limit for the next entry.
                        txtEingabe.InputType = ExtTextBox.enmInputType.Numeric10Space1;
                        txtEingabe.MaxLength = 16;
                        double flMenge = 1;
                        string vorz = "+";
                        if (!isBonierungAktiv)
                        {
                            // A stored quantity of zero falls back to 1.
                            if (double.Parse(lblEingabeOK.Text) != 0)
                            {
                                flMenge = double.Parse(lblEingabeOK.Text);
                            }
                            else
                                flMenge = 1;
                            if (flMenge < 0)
                                vorz = "-";
                            // The quantity is sent in thousandths without its sign, which travels
                            // separately in vorz. For -2.5 this gives vorz "-" and menge 2500, and
                            // the cast drops any digits past the third decimal.
                            Int32 menge = Math.Abs(((Int32)(flMenge * 1000.0)));
                            // The article number is zero-padded to 13 digits, so "4711" becomes
                            // "0000000004711". Text that is not a whole number throws into the
                            // catch.
                            string matchcode = string.Format("{0:D13}", long.Parse(txtEingabe.Text));
                            // The busy flag is set before the record is written, so a fast second
                            // Return is refused by the guard above.
                            isBonierungAktiv = true;
                            WriteBonierungToCode(vorz, menge, matchcode, string.Empty);
                            ResetMengenEingabe();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any failure is logged under the method name and also shown to the user.
                    WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "btnAnzgClick", ex.Message, nameof(DboxBonieren)));
                    MessageBox.Show(ex.Message);
                }
            }
        }
        /// <summary>
        /// Handles the function keys. Each key is identified by its two-digit Tag. Per key, the
        /// method sets busy flags, decides through schliessen whether the form closes, and writes a
        /// "PBTXTNR" record. Keys 10, 11 and 14 write their own record and skip the common tail.
        /// Key 29 writes only CHIPSTATUS, and only when its dialog returns OK.
        /// </summary>
        private void btnPushButton_Click(object sender, EventArgs e)
        {
            bool schliessen = true;
            // Gives the Tag as two digits, for example "7" becomes "07", or empty when the Tag is
            // missing or not a number.
            string sButtonNr = GetOnlyNrButton(sender);

             var button = (Button)sender;

            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS)) return;
            // Same busy guard as the confirm key, extended by the chip read lock and a pending
            // staff booking (isMBAktiv).
            if (isBonierungAktiv || isStornoAktiv || isUpDown || isPreiseRefreshAktiv || isLoading || lockReadChip || isChipPolling || isMBAktiv) return;
            if (clsVariablen.IsChipStatusAktiv) return;
            // isButtonAktiv is set when a key closes the form and is cleared again in
            // DboxBonieren_Shown. This blocks repeated key presses while the form is closing.
            if (clsVariablen.isButtonAktiv) return;
            // A button without a readable numeric Tag does nothing.
            if (string.IsNullOrEmpty(sButtonNr)) return;
            // Before any key is handled, key polling is suppressed, the press time is stored and
            // the chip reader's polling mode is switched off.
            clsVariablen.bNoPollingKey = true;
            vglDateTimeFlags = DateTime.Now;
            DisablePollingModeChipLeser();

            // Buttons that open a follow-up entry keep the form open (schliessen false) and mark
            // a booking as pending; a second press while pending is ignored.
            if (sButtonNr == "22")
            {
                if (isBonierungAktiv)
                {
                    return;
                }
                isBonierungAktiv = true;
                isSammelnAktiv = true;
                schliessen = false;
            }
            if (sButtonNr == "19")
            {
                if (isBonierungAktiv)
                    return;
                schliessen = false;
                isBonierungAktiv = true;

            }
            // Key 12 marks a booking as pending but leaves schliessen true, so it reaches the
            // common tail and closes the form.
            if (sButtonNr == "12")
            {
                isBonierungAktiv = true;
            }

            if (sButtonNr == "10")
            {
                // The value is sent in thousandths with a sign and eight digits, so -1.5 becomes
                // "-|00001500"; zero is sent as "+|00000000". An empty or unreadable box is sent
                // as zero.
                double eingabeWert;
                if (double.TryParse(txtEingabe.Text, out eingabeWert) && eingabeWert != 0.0)
                {
                    double flMenge = 0;
                    string vorz = "+";
                    flMenge = double.Parse(txtEingabe.Text);
                    if (flMenge < 0)
                        vorz = "-";
                    int menge = Math.Abs(((int)(flMenge * 1000.0)));
                    string data = vorz + "|" + string.Format("{0:D8}", menge);
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, data, _MKD.WS); ;
                }
                else
                {
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, $"+|{string.Format("{0:D8}", 0)}", _MKD.WS);
                }
                schliessen = false;
            }
            else
                if (sButtonNr == "11")//menge/////
            {
                if (lstPositionen.SelectedItems.Count > 0)
                {
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), GetZeilenummer(), _MKD.WS);
                }
                else
                {
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), "01", _MKD.WS);
                }
            }
            else
                if (sButtonNr == "14") //--retour///
            {
                schliessen = true;
                double eingabeWert;
                // Zero, negative or unreadable input in the box falls through to the stored
                // quantity.
                if (double.TryParse(txtEingabe.Text, out eingabeWert) && eingabeWert > 0)
                {
                    isBonierungAktiv = true;
                    double flMenge = 0;

                    flMenge = double.Parse(txtEingabe.Text);
                    int menge = ((int)(flMenge * 1000.0));
                    string data = $"{string.Format("{0:D8}", menge)}";

                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, data, _MKD.WS); ;
                }
                else
                {
                    // lblEingabeOK holds the quantity from the first confirm step and is empty
                    // after a reset. An empty label fails TryParse and zero is sent.
                    double retourbetrag = 0d;
                    if (double.TryParse(lblEingabeOK.Text,out retourbetrag))
                    {
                        if (retourbetrag > 0)
                        {
                            isBonierungAktiv = true;
                            double flMenge = 0;
                            flMenge = retourbetrag;
                            int menge = ((int)(flMenge * 1000.0));
                            string data = $"{string.Format("{0:D8}", menge)}";
                            KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, data, _MKD.WS);
                        }
                        else
                        {
                            KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, $"{string.Format("{0:D8}", 0)}", _MKD.WS);
                        }
                    }
                    else
                    {
                        KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, $"{string.Format("{0:D8}", 0)}", _MKD.WS);
                    }
                }
                // A return always closes the form, because schliessen is set to true at the start
                // of this branch.
                if (schliessen)
                {
                    Close();
                }

            }
            else
            {
                if (sButtonNr == "13") //Errechne Rest///
                {
                    // Key 13 keeps the default of closing the form.
                    schliessen = true;
                }
                // Key 15 marks a booking as pending even without a value. With a positive value it
                // sends the amount in thousandths, resets the entry, releases the lock port and
                // closes the form, then returns early so the common "PBTXTNR" write below is
                // skipped. Without a positive value it falls through to the common tail, which
                // closes the form and writes the key's text record.
                if (sButtonNr == "15") //Eingabe Retour///
                {
                    isBonierungAktiv = true;
                    double eingabeWert;
                    if (double.TryParse(txtEingabe.Text, out eingabeWert) && eingabeWert > 0)
                    {
                        double flMenge = 0;

                        flMenge = double.Parse(txtEingabe.Text);
                        int menge = ((int)(flMenge * 1000.0));
                        string data = $"{string.Format("{0:D8}", menge)}";
                        KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + sButtonNr, data, _MKD.WS);
                        ResetMengenEingabe();
                        // When the key lock is active, its serial port is closed and its timer
                        // stopped before the form closes.
                        if (_MKD.KasseDaten.SchlossAktiviert)
                        {
                            if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)                            
                                _MKD.KasseDaten.SerialPortSchloss.Close();                            
                            _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                        }
                        Close();

                        return;
                    }
                }
                // Key 18 opens a follow-up entry: it marks a booking as pending and keeps the form
                // open. A press while one is already pending is ignored.
                if (sButtonNr == "18")//gratis///Eintrag bauen
                {
                    if (isBonierungAktiv)
                        return;
                    isBonierungAktiv = true;
                    schliessen = false;
                }
                // Key 24 switches on program mode and marks the key red. While bPgm is set, a
                // further press only refocuses the entry box. bPgm is read by bsparte_Click and
                // reset to false in DboxBonieren_Load.
                if (sButtonNr == "24") //Preis und Artikel ändert ///Eintrag bauen
                {
                    if (bPgm)
                    {
                        txtEingabe.Focus();
                        return;
                    }

                    schliessen = false;
                    isBonierungAktiv = true;
                    bPgm = true;
                    var b = (Button)sender;
                    b.BackColor = Color.Red;
                }
                // MWST toggle: the state is read from btnMwst's colour. When red, btnMwst gets its
                // saved colour back and the text "Mwst: 1". Otherwise the pressed button saves its
                // colour in vglButtonColor, turns red and shows "MWST: 2". RefreshBonierteArtikel
                // also turns the toggle back when it lists items.
                if (sButtonNr == "27") //Mwst ändert
                {
                    schliessen = false;
                    if (btnMwst.BackColor == Color.Red)
                    {
                        btnMwst.BackColor = vglButtonColor;
                        btnMwst.Text = "Mwst: 1";
                    }
                    else
                    {
                        var b = (Button)sender;
                        b.Text = "MWST: 2";
                        vglButtonColor = b.BackColor;
                        b.BackColor = Color.Red;
                    }
                }
                // Key 28 behaves like key 18: it marks a pending booking, keeps the form open and
                // ignores a second press while pending.
                if (sButtonNr == "28") //Gratis
                {
                    if (isBonierungAktiv)
                        return;
                    isBonierungAktiv = true;
                    schliessen = false;
                }
                // Manual chip entry. On OK, chip polling is marked active and the dialog's
                // Uebergabe value is written as CHIPSTATUS. On cancel, the reader's polling mode
                // is switched back on. Both outcomes allow key polling again, and this key writes
                // no "PBTXTNR" record.
                if (sButtonNr == "29") //Chip Manuell
                {
                    var dlgChip = new AlmeDex.Forms.frmShowDboxChipManuell(_MKD);
                    if (dlgChip.ShowDialog() == DialogResult.OK)
                    {
                        isChipPolling = true;
                        KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", dlgChip.Uebergabe, _MKD.WS);

                    }
                    else
                    {
                        isChipPolling = false;
                        SetPollingModeChipLeser();
                    }
                    clsVariablen.bNoPollingKey = false;
                    txtEingabe.Focus();
                    schliessen = false;
                }
                else
                {
                    // Key 20 with chip reader type "G" closes the form and enables btnZwBon. For
                    // other reader types the form stays open, the chip-button booking mode is
                    // flagged, the reader toggle and btnZwBon are disabled and a booking is marked
                    // pending. When polling is on, the chip button press is also recorded and the
                    // label shows that the chip is being charged.
                    if (sButtonNr == "20")
                    {
                        if (_MKD.KasseDaten.Chipleser == "G")
                        {
                            schliessen = true;
                            btnZwBon.Enabled = true;
                        }
                        else
                        {
                            // wenn Chipsystem gesteuert wird, dann erstmal aus normaler Maske rausgehen

                            schliessen = false;

                            _MKD.KasseDaten.IsChipButtonBoniersystem = true;
                            tgChipleser.Enabled = false;
                            btnZwBon.Enabled = false;

                            if (_MKD.KasseDaten.ChipPolling)
                            {
                                isChipButtonPressed = true;
                                lblChip.Text = "CHIP wird abgebucht";
                            }

                                isBonierungAktiv = true;

                        }
                    }
                    // Key 30 starts a staff booking. isMBAktiv then blocks all function keys
                    // through the guard above.
                    if (sButtonNr == "30")//Personalbuchung///Eintrag bauen
                    {
                        if (isBonierungAktiv)
                            return;
                        isBonierungAktiv = true;
                        isMBAktiv = true;
                        schliessen = false;
                    }
                    txtEingabe.Focus();
                    // A closing key releases the lock port and its timer, sets isButtonAktiv to
                    // block further presses until the next Shown, stops tmTg and closes the form.
                    if (schliessen)
                    {
                        if(_MKD.KasseDaten.SchlossAktiviert)
                        {
                            if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                                _MKD.KasseDaten.SerialPortSchloss.Close();
                            _MKD.KasseDaten.TmSchlossTimer.Enabled = false;

                        }
                        clsVariablen.isButtonAktiv = true;
                        tmTg.Enabled = false;
                        Close();
                    }
                    // Written after Close() returns, for closing and non-closing keys alike. The
                    // record key is "PBTXTNR" plus the two-digit Tag, sDel and the button text.
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), _MKD.WS);
                }
            }
        }
        /// <summary>
        /// Cancels the selected position. isStornoAktiv is set so that the next
        /// RefreshBonierteArtikel reselects a line near the cancelled one. A press while a
        /// cancellation is pending does nothing at all.
        /// </summary>
        private void btnSto_Click(object sender, EventArgs e)
        {
            try
            {
                if (!isStornoAktiv)
                {
                    if (lstPositionen.SelectedItems.Count > 0)
                    {
                        isStornoAktiv = true;
                        // When only one line exists, iPosIndex -1 makes the refresh select
                        // whatever line ends up last.
                        if (lstPositionen.Items.Count == 1)
                        {
                            iPosIndex = -1;
                        }
                        // Sends the key's Tag and text together with the selected line number, for
                        // example "03" for the third line.
                        KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), GetZeilenummer(), _MKD.WS);
                    }
                    // The quantity entry is reset whether or not a line was selected.
                    ResetMengenEingabe();
                }

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "btnSto_Click", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
            finally
            {
                txtEingabe.Focus();
            }
        }
        /// <summary>
        /// Requests the previous page of positions. isUpDown allows only one paging request at a
        /// time and makes RefreshBonierteArtikel reset iPosIndex.
        /// </summary>
        private void btnAuf_Click(object sender, EventArgs e)
        {
            //mit diesen beiden Buttons wird der Positionshash nach oben bzw. unten geblättert
            if (!isUpDown)
            {
                isUpDown = true;
                KassePelrivexFilePCOM.WriteKasseFile("PGUP", _MKD.WS);
            }
        }
        /// <summary>
        /// Requests the next page of positions, using the same isUpDown lock as the up key.
        /// </summary>
        private void btnDown_Click(object sender, EventArgs e)
        {
            if (!isUpDown)
            {
                isUpDown = true;
                KassePelrivexFilePCOM.WriteKasseFile("PGDN", _MKD.WS);
            }
        }

        /// <summary>
        /// Focus has to move to txtEingabe before SendKeys, because SendKeys delivers the minus to
        /// the control that has focus.
        /// </summary>
        private void btnPlusMinus_Click(object sender, EventArgs e)
        {

            txtEingabe.Focus();
            SendKeys.Send("-");
        }

        /// <summary>
        /// Category button handler; the button's Tag is the category key. iPos records how far the
        /// method got, and the error message shows it. The method chooses the side-dish key, moves
        /// the red highlight to the pressed button, and then does one of three things: shows the
        /// main categories again, shows sub-categories, or asks for the prices of the category with
        /// a "PREISE?" record.
        /// </summary>
        private void bsparte_Click(object sender, EventArgs e)
        {
            int iPos = 0;
            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS)) return;
            // This guard also includes isLoading. That is why DboxBonieren_Load clears isLoading
            // before it calls this method.
            if (isBonierungAktiv || isPreiseRefreshAktiv || isLoading) return;
            var button = (Button)sender;
            iPos = 1;
            string sSparte = button.Tag.ToString();
            iPos = 2;
            // Ersetzt MWST bei Programm Taste bis zum nächsten Klick
            if (bPgm)
                bPgmSparteClick = true;
            else
                bPgmSparteClick = false;
            iPos = 3;
            // Fixed side dishes are switched off on every category click.
            isFixeBeilagen = false;
            iPos = 4;
            try
            {
                // Tag "6" is the side-dish button. It uses the side-dish key remembered from the
                // last category, or "BEIL" when that category has none.
                if (sSparte == "6")// Klick auf Beilage
                {
                    iPos = 5;
                    
                    // ist die Beilage nicht als Substaste hinterlegt
                    if (string.IsNullOrEmpty(beilproSparte))
                    {
                        iPos = 6;
                        sSparte = "BEIL";/// wegen der Grafik 
                    }
                    else
                    {
                        iPos = 7;
                        // ist die Beilage als Substaste hinterlegt, diese holen
                        sSparte = beilproSparte;
                    }
                    iPos=8;
                }
                // berechnung für Sub-Sparte
                else
                {
                    // hashproSp maps a category to its side-dish key. A category without an entry
                    // inherits the key of the sub-category level currently shown, or none.
                    if (hashproSp.ContainsKey(sSparte))
                    {
                        beilproSparte = hashproSp[sSparte].ToString();
                        iPos = 9;
                    }
                    else
                    {
                        /// damit die aktulle Grafik gezeigt wird für diese gedrückte Sparte
                        if (!string.IsNullOrEmpty(beilSubSparte))
                            beilproSparte = beilSubSparte;
                        else
                            beilproSparte = string.Empty;
                        iPos = 10;
                    }
                }


                // The previously pressed category button gets the card colours from
                // clsVariablen.ColorKarten back before the new one turns red.
                if (letzterSpartenButton != null)
                {
                    letzterSpartenButton.BackColor = GetColors(clsVariablen.ColorKarten).BackColor;
                    letzterSpartenButton.ForeColor = GetColors(clsVariablen.ColorKarten).ForeColor;
                    iPos = 13;
                }
                button.BackColor = Color.Red;
                iPos = 14;
                letzterSpartenButton = button;
                iPos = 15;

                // "PREVIOUS" leaves the sub-category level: the main categories are shown again
                // and the inherited side-dish key is dropped.
                if (sSparte == "PREVIOUS")
                {
                    // die Sparten wieder anzeigen mit der entsprechenden gpfActive-Grafik
                    DisplaySparten(aktKarte, true);
                    beilSubSparte = string.Empty;
                    iPos = 16;
                }
                else
                {
                    // hier wird getestet ob eine Sub-Sparte für die gedrückte Sparte existiert
                    if (CheckSubSparten(aktKarte, sSparte))
                    {
                        // anzeige der entsprechenden Sub-Sparten
                        DisplaySubSparten(aktKarte, sSparte);
                        // damit wird der entsprechenede Conainer für Grafik geladen
                        beilSubSparte = beilproSparte;
                        iPos = 17;
                    }
                    else
                    {
                        // A category without sub-categories requests its prices. The category,
                        // first page and price-refresh flag are stored before the request, and
                        // isPreiseRefreshAktiv then blocks this handler and the keys until it is
                        // cleared.
                        arSparteDisp = sSparte;
                        arNextSite = false;
                        isPreiseRefreshAktiv = true;
                        iPos = 18;
                        KassePelrivexFilePCOM.WriteKasseFile("PREISE?", sSparte, _MKD.WS);
                        iPos = 19;
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "bsparte_Click", ex.Message, nameof(DboxBonieren)));
                // The message includes the step reached and the category key, to locate the
                // failure.
                MessageBox.Show(ex.Message +" Position: "+iPos.ToString()+"Sparte: "+ sSparte);
            }
            finally
            {
                // Remembers the last pressed category button even after an error.
                // DboxBonieren_Load uses it to restore the category when the form opens again.
                if (letzterSpartenButton != null)
                {
                    clsVariablen.BonierSparteButton = letzterSpartenButton;
                    iPos = 17;
                }
                txtEingabe.Focus();

            }
        }
        /// <summary>
        /// Rebuilds the position list from the pipe-separated records in ListeBonierteArtikel and
        /// then selects a line. When a cancellation is pending, the selection stays near the
        /// cancelled line. In edit mode, the edited line is selected again. Otherwise the last line
        /// is selected.
        /// </summary>
        private void RefreshBonierteArtikel(bool isEditAktiv)
        {
            string sVorz;
            string sText;
            string sAgr = string.Empty;
            double flMenge;
            int iMenge;
            string ssc;
            string sGrp;
            double flEpreis;
            string sPosInfo;
            double flaP1;
            double flaP2;
            string sAufschlagRabatt = "+";
            double flsuTisch =0d;
            // The table-position map is cleared before the try, so an early return or an error
            // never leaves stale entries for WriteBonierungToCode.
            hashTiPos.Clear();

            try
            {
                // Columns 7 and 8 hold the two extra prices and are only visible while a discount
                // is active.
                if (!rabattAktiv)
                {
                    lstPositionen.Columns[7].Width = 0;
                    lstPositionen.Columns[8].Width = 0;
                }
                else
                {
                    lstPositionen.Columns[7].Width = 40;
                    lstPositionen.Columns[8].Width = 50;
                }
                // The total shows zero whenever the list turns out to be missing or empty.
                lblSuTisch.Text =clsVariablen.SetToNull2NachKomma;
                lstPositionen.Items.Clear();
                if (_MKD.KasseDaten.ListeBonierteArtikel == null)
                {
                    return;
                }
                if (_MKD.KasseDaten.ListeBonierteArtikel.Count == 0)
                {
                    return;
                }
                if (btnMwst.BackColor == Color.Red)
                {
                    btnMwst.BackColor = vglButtonColor;
                    btnMwst.Text = "Mwst: 1";
                }

                foreach (string strlisteBonierteArtikel in _MKD.KasseDaten.ListeBonierteArtikel)
                {
                    // Field layout: 0 key used as Tag, 1 text, 2 a "-" marker, 3 quantity in
                    // thousandths, 4 count, 5 group, 6 position info, 7 unit price in cents, 8
                    // ssc, 9 and 10 extra prices in cents, 11 sign of the discount or surcharge,
                    // 12 total in cents, 13 table position. A record with fewer than 14 fields
                    // throws into the catch.
                    string[] PosInfo = strlisteBonierteArtikel.Split('|');
                    sVorz = PosInfo[0];
                    sText = PosInfo[1];
                    // Only a "-" marker is kept, as a prefix to the quantity shown.
                    if (PosInfo[2].Trim() == "-")
                        sAgr = PosInfo[2];
                    else
                        sAgr = string.Empty;
                    // Thousandths and cents are scaled down, so "2500" becomes 2.5 and "1250"
                    // becomes 12.5.
                    flMenge = double.Parse(PosInfo[3]) / (1000.0);
                    iMenge = int.Parse(PosInfo[4]);
                    sGrp = PosInfo[5];
                    sPosInfo = PosInfo[6];
                    flEpreis = double.Parse(PosInfo[7]) / 100.0;
                    ssc = PosInfo[8];
                    flaP1 = double.Parse(PosInfo[9])/100.0;
                    flaP2 = double.Parse(PosInfo[10])/100.0;
                    sAufschlagRabatt = PosInfo[11];
                    flsuTisch = double.Parse(PosInfo[12]) / (100.0);
                    string TiPos = PosInfo[13];
                    // "00000" means no table position. Other values are stored under field 0 so
                    // that bookings can map it.
                    if (TiPos != "00000")
                        hashTiPos.Add(sVorz, TiPos);
                    var lvi = new ListViewItem(sText);
                    lvi.Tag = sVorz;
                    // For example, marker "-" and quantity 2.5 show as "-2.5".
                    lvi.SubItems.Add(sAgr + flMenge.ToString());
                    lvi.SubItems.Add(iMenge.ToString());
                    lvi.SubItems.Add(sGrp);
                    lvi.SubItems.Add(sPosInfo);
                    lvi.SubItems.Add(clsHelpFunc.FormatDouble2(flEpreis));
                    lvi.SubItems.Add(ssc);
                    // Extra prices are appended only when positive. If the first is zero and the
                    // second positive, the second ends up in column 7.
                    if (flaP1 > 0)
                        lvi.SubItems.Add(flaP1.ToString());
                    if (flaP2 > 0)
                        lvi.SubItems.Add(flaP2.ToString());
                   
                    lstPositionen.Items.Add(lvi);
                }
                // Only the sign and total of the last record remain after the loop. A "-" shows
                // the total negated in red, so "1575" becomes -15.75. Any other sign shows it in
                // green.
                if (sAufschlagRabatt == "-")
                {
                    flsuTisch *= -1;
                    lblSuTisch.ForeColor = Color.Red;
                }
                else

                {
                    lblSuTisch.ForeColor = Color.Green;
                }
                lblSuTisch.Text=clsHelpFunc.FormatDouble2(flsuTisch);
                txtEingabe.Focus();
                // Cancellation mode: iPosIndex -1 selects the last line. An index still within the
                // list is selected again. Otherwise the line before it is selected and iPosIndex
                // is reset.
                if (isStornoAktiv)
                {
                    if (iPosIndex == -1)//letzte Zeile wird angezeigt und ausgegraut
                    {
                        lstPositionen.Items[lstPositionen.Items.Count - 1].Selected = true; //reselektieren

                    }
                    else
                    {
                        if (lstPositionen.Items.Count >= iPosIndex + 1)
                        {
                            lstPositionen.Items[iPosIndex].Selected = true;
                        }
                        else
                        {
                            int idx = iPosIndex - 1;
                            iPosIndex = -1;
                            lstPositionen.Items[idx].Selected = true;
                        }
                    }
                    return;
                }


                // Edit mode selects the line at iPosIndex again and skips the resets below.
                if (isEditAktiv)
                {
                    lstPositionen.Items[iPosIndex].Selected = true;
                    return;

                }

                // bei upDown: ListindexPosition auf 0
                if (isUpDown)
                {
                    // Paging and collecting both reset the remembered line. Collecting also ends
                    // here, but isUpDown is not cleared in this method.
                    iPosIndex = -1;
                }
                if (isSammelnAktiv)
                {
                    iPosIndex = -1;
                    isSammelnAktiv = false;
                }
                if (iPosIndex >= lstPositionen.Items.Count)
                {
                    iPosIndex = -1;
                }
                if (lstPositionen.Items.Count > 0)
                {
                    // In the normal path the last line is always selected.
                    lstPositionen.Items[lstPositionen.Items.Count - 1].Selected = true;
                }
            }
            catch (Exception ex)
            {
                // Errors are logged but not shown to the user.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "RefreshBonierteArtikel", ex.Message, nameof(DboxBonieren)));
            }
        }
        /// <summary>
        /// Key polling stays suppressed while focus is outside the entry box.
        /// </summary>
        private void txtEingabe_Leave(object sender, EventArgs e)
        {
            clsVariablen.bNoPollingKey = true;
        }

        private void txtEingabe_TextChanged(object sender, EventArgs e)
        {


        }

        /// <summary>
        /// Key polling is allowed again once the entry box has focus.
        /// </summary>
        private void txtEingabe_Enter(object sender, EventArgs e)
        {
            clsVariablen.bNoPollingKey = false;
        }

        /// <summary>
        /// Return in the entry box runs the same two-step logic as the confirm key.
        /// </summary>
        private void txtEingabe_KeyDown(object sender, KeyEventArgs e)
        {

            if (e.KeyCode == Keys.Return)
            {
                btnAnzg_Click(sender, e);
            }
        }
        /// <summary>
        /// Puts the entry back into the quantity step: box text reset, numeric input type,
        /// 16-character limit, stored quantity cleared and eingabeMenge set to true. The text is
        /// selected so that the next keystroke replaces it.
        /// </summary>
        private void ResetMengenEingabe()
        {
            txtEingabe.Focus();
            txtEingabe.Text = clsVariablen.SetToNull3NachKomma;
            txtEingabe.InputType = ExtTextBox.enmInputType.Numeric10Space1;
            txtEingabe.MaxLength = 16;
            lblEingabeOK.Text = string.Empty;
            eingabeMenge = true;
            txtEingabe.SelectionStart = 0;
            txtEingabe.Select(0, txtEingabe.Text.Length);
        }
        /// <summary>
        /// Builds the "PBTXTNR" suffix from the Tag and the button text. For example, Tag "5" and
        /// text "Gratis\nBon" become "05", then sDel, then "Gratis Bon". A missing Tag gives an
        /// empty string. A Tag that is not a number is logged, shown and also gives an empty
        /// string.
        /// </summary>
        private string GetTextNrButton(object sender)
        {
            try
            {
                var button = (Button)sender;
                string text = string.Empty;
                if (button.Tag == null) return string.Empty;

                if (button.Text.Contains("\n"))
                {
                    text = button.Text.Replace("\n", " ");
                }
                else
                    text = button.Text;
                return string.Format("{0:D2}", int.Parse(button.Tag.ToString())) + sDel + text;
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "GetTextNrButton", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Aus einem Button den Tag zurückgeben
        /// </summary>
        /// <param name="sender"></param>
        /// <returns></returns>
        private string GetOnlyNrButton(object sender)
        {
            // For example, Tag "7" becomes "07". A Tag that is not a number is only logged and
            // gives an empty string, which makes btnPushButton_Click return.
            try
            {
                var button = (Button)sender;
                if (button.Tag == null) return string.Empty;
                return string.Format("{0:D2}", int.Parse(button.Tag.ToString()));
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "GetOnlyNrButton", ex.Message, nameof(DboxBonieren)));
                return string.Empty;
            }
        }

        /// <summary>
        /// Stores the scale factors after a resize. DboxBonieren_Load uses scaleX to widen the list
        /// columns once, and clsVariablen receives the factors as well.
        /// </summary>
        private void slResizer1_AfterResize(object sender, Klik.Windows.Forms.SizeLib.v3.AfterResizeEventArgs e)
        {
            scaleFont = e.FontScale;
            scaleX = e.XScale;
            scaleY = e.YScale;
            clsVariablen.XScale = e.XScale;
            clsVariablen.YScale = e.YScale;
        }
        /// <summary>
        /// Writes a BONIERUNG record made of sign, quantity in thousandths padded to eight digits,
        /// article number, table text and category, separated by sDel. The table text is aktTiPos,
        /// unless hashTiPos, filled by RefreshBonierteArtikel, holds a mapped value for it.
        /// </summary>
        private void WriteBonierungToCode(string vorz, int menge, string arnr, string sparte)
        {
            string aktText = aktTiPos;
            isBonierungAktiv = true;
            if (hashTiPos.Count > 0)
            {
                if (hashTiPos.Contains(aktTiPos))
                {
                    aktText = hashTiPos[aktTiPos].ToString();
                }
            }
            string sData = vorz + sDel + string.Format("{0:D8}", menge) + sDel + arnr + sDel + aktText + sDel + sparte;
            KassePelrivexFilePCOM.WriteKasseFile("BONIERUNG", sData, _MKD.WS);
        }
        /// <summary>
        /// Returns the selected line as a 1-based two-digit number, so index 2 gives "03". With no
        /// selection, SelectedItems[0] throws and "00" is returned.
        /// </summary>
        private string GetZeilenummer()
        {
            try
            {
                int i = lstPositionen.SelectedItems[0].Index + 1;
                return string.Format("{0:D2}", i);
            }
            catch (Exception)
            {
                return "00";
            }
        }
        /// <summary>
        /// Marks the window as hidden. If the panel table is filled, pnArtikel is pointed at its
        /// "PNNULL" entry. If there is no panel table, the article panel's controls are cleared.
        /// </summary>
        private void DboxBonieren_FormClosing(object sender, FormClosingEventArgs e)
        {
            isWindowShown = false;
            if (clsVariablen.hashArtikelPanel != null)
            {
                if (clsVariablen.hashArtikelPanel.Count > 0)
                {
                    pnArtikel = (Panel)clsVariablen.hashArtikelPanel["PNNULL"];
                }
            }
            else
            {
                pnArtikel.Controls.Clear();
                if (pnArtikel.Controls.Count > 0)
                    pnArtikel.Controls.Clear();
            }

        }
        /// <summary>
        /// Starts the configured chip reader ("M", "E" or "S") if one exists, resets the booking
        /// state and shows the categories. It restores the last pressed category if one is
        /// remembered, lists the booked positions and prepares the quantity entry. Load leaves
        /// isLoading true on both paths.
        /// </summary>
        private void DboxBonieren_Load(object sender, EventArgs e)
        {
            try
            {
                lblChip.Text = string.Empty;
                isLoading = true;
                switch (_MKD.KasseDaten.Chipleser.Trim())
                {
                    case "M":
                        // muss wegen Chipleser nachträglich geöffnet werden, oder wenn ein anderer Ganztag-Ausweis als Kunde eingelesen wird
                        if (clsVariablen.m_mprChipLeser != null)
                        {
                            clsVariablen.m_mprChipLeser.StartReader();
                        }
                        break;

                    case "E":
                        // Chipleser EVIS
                        if (clsVariablen.m_ChipEvis != null)
                            clsVariablen.m_ChipEvis.StartReader();
                        break;

                    case "S":
                        // Chipleser SiPass
                        if (clsVariablen.m_ChipSipass != null)
                            clsVariablen.m_ChipSipass.StartReader();
                        break;
                }

                // The click buffer is recreated on every load.
                _clickBuffer = new List<SBButton>();
                oldColor = btnUmschalt.BackColor;
                lstPositionen.ColumnWidthChanging += lstPositionen_ColumnWidthChanging;
                clsVariablen.bNoPollingKey = false;
                bPgm = false;
                btnPGM.BackColor = btnRE.BackColor;
                arNextSite = false;
                iPosIndex = -1;
                InitDisplayButtons();
                // Tables 99500 to 99599 are flagged as Fassungs tables and forget the remembered
                // category, so they always start at the main categories.
                if (_MKD.KasseDaten.Tischnummer >= 99500 && _MKD.KasseDaten.Tischnummer <= 99599)
                {
                    isFassungsTisch = true;
                    clsVariablen.BonierSparteButton = null;
                }
                else
                    isFassungsTisch = false;
                isBonierungAktiv = false;

                isMBAktiv = false;
                isUpDown = false;
                isStornoAktiv = false;
                // isLoading is cleared around bsparte_Click because that handler returns while
                // isLoading is set. NotRefreshPreis is raised only while the categories are first
                // built.
                if (clsVariablen.BonierSparteButton != null)
                {
                    if (isLoading) isLoading = false;
                    NotRefreshPreis = true;
                    // das wird beim Programmstart gesetzt
                    if (hashproSp.Count == 0) DisplaySparten(aktKarte, false);
                    NotRefreshPreis = false;
                    bsparte_Click(clsVariablen.BonierSparteButton, new EventArgs());
                    if (!isLoading) isLoading = true;
                }
                else
                {
                    // Clearing vglaktKarte before DisplaySparten means the current card is not
                    // taken as already shown.
                    vglaktKarte = string.Empty;
                    DisplaySparten(aktKarte, false);
                }
                // The entry always starts in the quantity step, with the positions refreshed
                // outside edit mode.
                eingabeMenge = true;
                RefreshBonierteArtikel(false);
                txtEingabe.Text = clsVariablen.SetToNull3NachKomma;
                lblEingabeOK.Text = string.Empty;
                txtEingabe.SelectAll();
                txtEingabe.Focus();
                // When the till must leave the table after a minute, tmTg starts and vglDateTime
                // records the start time.
                if (_MKD.KasseDaten.Tischnacheinerminuteverlassen)
                {
                    tmTg.Enabled = true;
                    vglDateTime = DateTime.Now;
                }
                if (isAenderungWasAktiv)
                {
                    isAenderungWasAktiv = false;
                    SetAenderungVisible(true);
                }
                // scale the line-width of the ListView according to the screen resolution
                if (!ListScaled)
                {
                    // ListScaled ensures the widths are multiplied only once, even if the form
                    // loads again. A width of 100 at scaleX 1.25 becomes 125.
                    ListScaled = true;
                    for (int i = 0; i < lstPositionen.Columns.Count; i++)
                    {
                        lstPositionen.Columns[i].Width = (int)(lstPositionen.Columns[i].Width * scaleX);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DboxBonieren_Load", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
            finally
            {
            }

        }
        /// <summary>
        /// Column widths are locked: every drag is cancelled and the old width kept.
        /// </summary>
        private void lstPositionen_ColumnWidthChanging(object sender, ColumnWidthChangingEventArgs e)
        {
            e.NewWidth = lstPositionen.Columns[e.ColumnIndex].Width;
            e.Cancel = true;
        }
        /// <summary>
        /// Marks the window as shown and clears isButtonAktiv, which lets function keys through
        /// again. When polling is on, btnZwBon is enabled only for reader type "G". The first time
        /// the form is shown, the side-dish and card panel and button sizes and positions are
        /// saved.
        /// </summary>
        private void DboxBonieren_Shown(object sender, EventArgs e)
        {
            try
            {
                txtEingabe.Focus();
                isWindowShown = true;
                clsVariablen.isButtonAktiv = false;
                if (_MKD.KasseDaten.ChipPolling)
                {
                    switch (_MKD.KasseDaten.Chipleser.Trim())
                    {
                        case "M":
                            btnZwBon.Enabled = false;
                            break;

                        case "G":
                            btnZwBon.Enabled = true;
                            break;

                        case "E":
                            btnZwBon.Enabled = false;
                            break;

                        case "S":
                            btnZwBon.Enabled = false;
                            break;
                    }
                }
                if (!isSizeSaved)
                {
                    isSizeSaved = true;
                    SizeOfPanelBeilKarte = pnBeilKarte.Size;
                    LocationOfPanelBeilKarte = pnBeilKarte.Location;
                    SizeOfbtnBeilagen = btnBeilagen.Size;
                    SizeOfbtnKarte = btnKarte.Size;
                    LocationOfbtnKarte = btnKarte.Location;
                    LocationOfbtnBeilage = btnBeilagen.Location;
                }
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("Fehler bei Bonieren_Shown " + ex.Message);
            }
        }
        /// <summary>
        /// Starts a discount on the selected line. It sets isStornoAktiv like a cancellation, so
        /// the refresh reselects the line and further keys are blocked. Unlike a cancellation, it
        /// does not reset the quantity entry.
        /// </summary>
        private void btnRabatt_Click(object sender, EventArgs e)
        {
            try
            {
                if (!isStornoAktiv)
                {
                    if (lstPositionen.SelectedItems.Count > 0)
                    {
                        isStornoAktiv = true;
                        KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(sender), GetZeilenummer(), _MKD.WS);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "btnRabatt_Click", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// The keyboard hook and tmTg are stopped before the modal discount dialog opens with this
        /// form's owner as its owner. Neither is restarted here.
        /// </summary>
        public void ShowDboxRabatt()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                var frmrabatt = new AlmeDex.Forms.frmShowDboxRabatt(_MKD);
                frmrabatt.ShowDialog(Owner);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ShowDboxRabatt", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Shows the staff booking list in place of the article panel, at the same position and
        /// size.
        /// </summary>
        public void ShowMBDisp()
        {
            try
            {
                pnArtikel.Visible = false;
                pnMBDisp.Visible = true;
                pnMBDisp.Location = pnArtikel.Location;
                pnMBDisp.Size = pnArtikel.Size;

                lstMBDisp.Items.Clear();

                // Each KasseList entry is split: field 1 is shown as a quantity with three
                // decimals, field 2 is the text, and fields 0 and 3 are stored in the Tag as
                // "matchcode|ean".
                foreach (string str in _MKD.KasseDaten.KasseList)
                {
                    var splitt = clsHelpFunc.SplittStringData(str);
                    var lvi = new ListViewItem(clsHelpFunc.GetFormatedDouble3(splitt[1]));
                    lvi.SubItems.Add(splitt[2].Trim());
                    lvi.Tag = splitt[0].Trim() + "|" + splitt[3].Trim();// matchcode | ean
                    lstMBDisp.Items.Add(lvi);
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ShowDboxRabatt", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Like the discount dialog, this stops the keyboard hook and tmTg first, but it opens the
        /// chip top-up dialog without an owner.
        /// </summary>
        public void ShowDboxChipAufwerten()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                var frmChipf = new frmDboxChipAufwerten(_MKD);
                frmChipf.ShowDialog();

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ShowDboxChipAufwerten", ex.Message, nameof(DboxBonieren)));
                MessageBox.Show(ex.Message);
            }
        }

    }

}
