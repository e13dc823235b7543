/*
 * The methods here drive the booking window's secondary screens and its position editor for a till
 * that is controlled through command strings. Most dialog openers first stop the global keyboard
 * hook and the idle timer tmTg, then show a modal form that gets the shared _MKD context. The edit
 * panel is filled from the pipe-separated record in _MKD.KasseDaten.Daten2, and each user action
 * goes back to the till through KassePelrivexFilePCOM.WriteKasseFile as a command such as "OK",
 * "C" or "SELECT". RefreshPreise and RefreshBonierungen end a round trip: they clear the shared
 * in-progress flags, restart the hook and reset vglDateTime, which tmTg_Tick uses to close the
 * window after 60 idle seconds. Most catch blocks log through WriteLog and show the message
 * without rethrowing, so the caller carries on.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Drawing;

using MouseKeyboardLibrary;
using System.Management;                      


namespace AlmeDex
{
    public partial class DboxBonieren : Form
    {
        /// <summary>
        /// Stops the keyboard hook and the idle timer so neither fires while the modal chip dialog,
        /// owned by this.Owner, is open. This method does not restart either one; RefreshPreise,
        /// ShowArDisp and the finally block of RefreshBonierungen call keyboardhook.Start, and
        /// DboxBonieren_Activated turns the timer back on.
        /// </summary>
        public void ShowDboxChipVerwaltung()
        {
            try
            {
                //Proceeing Chipsearch
                keyboardhook.Stop();
                tmTg.Enabled = false;
                frmShowDboxChipVerwaltung showDBoxChipVerwaltung = new frmShowDboxChipVerwaltung(_MKD);
                showDBoxChipVerwaltung.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                // The exception is logged with a method tag and the class name, then shown to the
                // user, and is not rethrown, so a failed dialog leaves the booking window open.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxChopVerwaltung", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowPreis()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // The price dialog is kept in the showDboxPreis field rather than a local, so it
                // can still be reached after ShowDialog returns; ShowArText reuses the same field
                // with another constructor.
                showDboxPreis = new DboxPreis(_MKD);
                showDboxPreis.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowPreis", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowWaage()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // The scale dialog is stored in showDboxWaage because ShowDboxWaageStatus later
                // forwards scale events to this instance, and that method treats a null field as a
                // cancelled scale session.
                showDboxWaage = new DboxWaage(_MKD);
                showDboxWaage.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowPreis", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowDboxZaehlerstand()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // The same form class also serves ShowDboxIstbestand with the two flags swapped:
                // (true, false) here and (false, true) there. This one opens without an owner
                // window.
                Forms.frmShowDboxZaehler showZaehlerstand = new Forms.frmShowDboxZaehler(_MKD, true, false);
                showZaehlerstand.ShowDialog();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxZahlerstand", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowDboxIstbestand()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                Forms.frmShowDboxZaehler frmEdit = new Forms.frmShowDboxZaehler(_MKD, false, true);
                frmEdit.ShowDialog();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDobxIstbestand", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowDboxBeilagen()
        {
            try
            {
                // The flag is set before DisplayFixeBeilagenArtikel runs, so it is already true
                // while the side dishes from KasseDaten.BeilagenListe are shown. Unlike the dialog
                // methods, this one leaves both the keyboard hook and tmTg running.
                isFixeBeilagen = true;
                DisplayFixeBeilagenArtikel(_MKD.KasseDaten.BeilagenListe);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxBeilagen", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowDboxAnzahlung()
        {
            //04.01.2012 Funktion wie ZaDIsp aufrufen
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // The dialog gets the shared context plus a true flag. ShowDboxZaDisp follows the
                // same stop-hook, stop-timer, ShowDialog pattern.
                DboxBedienerTischUebergabe frmEdit = new DboxBedienerTischUebergabe(_MKD, true);
                frmEdit.ShowDialog();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxAnzahlung", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void ShowDboxZaDisp()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // This uses DboxZlDisp's constructor that takes a bool; btnKarte_Click opens the
                // same class with an int operator type instead.
                DboxZlDisp frm = new DboxZlDisp(_MKD, true);
                frm.ShowDialog();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxZadisp", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }            
        }

        /// <summary>
        /// ShowDboxProduktInfo - PC DBOX Artikelinfo
        /// 23.05.2011 aus CreateMenueClass übernommen
        /// Bezeichnung,Gibt den Artikel andwesenhier dem Preiß etc.
        /// </summary>
        public void ShowDboxProduktInfo()
        {
            try
            {
                // Chip-reader polling is switched off for as long as the product info dialog is
                // open, and isProduktInfoAktiv marks that state. Both are undone only after
                // ShowDialog returns normally.
                keyboardhook.Stop();
                tmTg.Enabled = false;
                DisablePollingModeChipLeser();
                isProduktInfoAktiv = true;
                frmProduktInfo frm = new frmProduktInfo(_MKD);
                frm.ShowDialog(this.Owner);
                isProduktInfoAktiv = false;
                SetPollingModeChipLeser();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxProduktInfo", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        
        /// <summary>
        /// SetAenderungVisible - Ändert die Sichtbarkeit der Panelcontrols auf True/False
        /// </summary>
        /// <param name="endis">Boolwert ob sich die Controls ändern sollten</param>
        private void SetAenderungVisible(bool endis)
        {
            // Switches between two layouts. With true the normal booking panels, input box and
            // totals label are visible and pnEdit is hidden; with false only pnEdit shows. Because
            // every control is set from the same argument, exactly one layout is visible
            // afterwards.
            pnArtikel.Visible = endis;
            pnSparten.Visible = endis;
            pnFunktionen.Visible = endis;
            pnAnzeige.Visible = endis;
            btnEdit.Visible = endis;
            lblSuTisch.Visible = endis;
            lblEingabeOK.Visible = endis;
            txtEingabe.Visible = endis;
            pnEdit.Visible = !endis;
        }
        /// <summary>
        /// ShowDboxAenderung - Ändert die Anzeige einer Position
        /// Setzt die Flags bei Preisänderung Retrozahl etc.
        /// </summary>
        public void ShowDboxAenderung()
        {
            try
            {
                // While the editor is open, the serial lock port and its timer are shut down when
                // the lock feature is on. DboxBonieren_Activated reopens the port and restarts the
                // timer the next time the form is activated.
                keyboardhook.Stop();
                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                    }
                }
                tmTg.Enabled = false;
                // isEditSelected is set by lstPositionen_Click when a row is clicked during
                // editing. In that case the list is not reloaded, and the flag is cleared so the
                // next call reloads it again.
                if (!isEditSelected)
                {
                    RefreshBonierteArtikel(true);
                }
                else isEditSelected = false;

                // Once this is true, a click in the position list only reports the row to the till
                // ("SELECT") and no longer books a quantity.
                isAenderungWasAktiv = true;
                // All editor controls start disabled, and the flag string from Daten2 below turns
                // on only the ones the till allows for this position.
                txtEditRetr.Enabled = false;
                txtEditMenge.Enabled = false;
                txtEditPreis.Enabled = false;
                txtEditBez.Enabled = false;
                cboEditPreis.Enabled = false;
                btnEditSplitten.Enabled = false;
                btnEditZimmer.Enabled = false;
                btnEditRetrLoeschen.Enabled = false;
                
                // Daten holen
                string strDaten2 = _MKD.KasseDaten.Daten2;
                string strVz;
                // Daten2 is split on '|'. Field 0 is a string of '0'/'1' flags, one per control in
                // this order: retro box, quantity, price, text, split, price combo, room button,
                // delete-retro button. Fields 1 to 8 hold the values. With fewer than eight flag
                // characters or nine fields, the index access throws; the catch below logs it, and
                // the layout stays unswitched.
                string[] tabText = strDaten2.Split('|');
                char[] einAus = tabText[0].ToCharArray();
                if (einAus[0] == '1')
                {
                    txtEditRetr.Enabled = true;
                    // extBoxAend is the text box that the on-screen keyboard handlers
                    // (btnSpace_Click, btnEditPlusMinus_Click) type into. The retro box becomes
                    // the target when it is enabled, and txtRetr_Enter later moves the target to
                    // whichever box gets focus.
                    extBoxAend = txtEditRetr;
                }
                if (einAus[1] == '1')
                {
                    txtEditMenge.Enabled = true;
                }
                if (einAus[2] == '1')
                {
                    txtEditPreis.Enabled = true;
                }
                if (einAus[3] == '1')
                {
                    txtEditBez.Enabled = true;
                }
                if (einAus[4] == '1')
                {
                    btnEditSplitten.Enabled = true;
                }
                if (einAus[5] == '1')
                {
                    cboEditPreis.Enabled = true;
                }
                if (einAus[6] == '1')
                {
                    btnEditZimmer.Enabled = true;
                }
                if (einAus[7] == '1')
                {
                    btnEditRetrLoeschen.Enabled = true;
                }

                lblEditPreis.Text = tabText[1].Trim();
                if (String.IsNullOrEmpty(tabText[2].Trim()))
                {
                    // An empty field 2 shows the placeholder "Preis". btnEditOK_Click and
                    // btnSchließen_Click treat that exact text as "no selection" and send an empty
                    // value instead.
                    cboEditPreis.Text = "Preis";
                }
                else cboEditPreis.Text = tabText[2].Trim();
                txtEditRetr.Text = tabText[3].Trim();
                strVz = tabText[4].Trim();
                double dParse = 0;
                double dCheck = 0;
                // Field 5 carries the quantity in thousandths and field 4 its sign. For example,
                // "2500" with sign "-" becomes 2.5 and then -2.5, shown with three decimals; an
                // unparsable field gives 0.
                if (Double.TryParse(tabText[5].Trim(), out dParse))
                {
                    dCheck = dParse / 1000;
                }
                else dCheck = 0;

                if (strVz == "-") dCheck = dCheck * -1;

                txtEditMenge.Text = clsHelpFunc.FormatDouble3(dCheck); ;

                // The price text in field 6 is passed to the helper untrimmed, which formats it
                // with two decimals.
                txtEditPreis.Text = clsHelpFunc.GetFormatedDouble2(tabText[6]);
                txtEditBez.Text = tabText[7].Trim();
                int iCheck = 0;
                // Only a valid integer in field 8 is shown, and re-parsing normalises it (for
                // example "007" becomes "7"); anything else leaves the label empty.
                if (Int32.TryParse(tabText[8].Trim(), out iCheck))
                {
                    lblEditRest.Text = Int32.Parse(tabText[8]).ToString();
                }
                else
                {
                    lblEditRest.Text = String.Empty;
                }
                // The switch to the edit layout comes last, after every control is filled, and
                // focus goes to the retro box.
                SetAenderungVisible(false);
                txtEditRetr.Focus();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxAenderung", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// ShowDboxWaageStatus - Öffnet die WaageForm abhängig ob schon eine Waage gelesen wurde 
        /// 09.12.2012 Aus MaskeSrc Klasse entnommen
        /// </summary>
        /// <param name="waagegelesen">Bool ob schon eine Waage gelesen wurde</param>
        public void ShowDboxWaageStatus(bool waagegelesen)
        {
            try
            {
                // true means a weight has already been read, so the result is handed to the open
                // scale dialog. false means the scale is starting; a missing dialog instance is
                // taken as a cancelled scale, and the till gets the same "C" command that
                // btnEditAbbrechen_Click sends.
                if (waagegelesen)
                {
                    //Wenn schon eine Waage gelesen wurde zeige das Ergebnis
                    showDboxWaage.WaageGelesen();
                }
                else
                {
                    //Wenn die Waage erst gestartet wird und noch keine klasse gesetzt ist
                    if (showDboxWaage != null)
                    {
                        //Zeige die WaageDbox
                        showDboxWaage.ShowDboxWaage();
                    }
                    else
                    {
                        //Die Waage wurde abgebrochen und das Bonierfenster wird angezeigt
                        KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
                    }
                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxWaage", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message, "ShowDboxWaage");
            }
        }

        /// <summary>
        /// ShowDboxZwRe - 05.01.2012 Neue DBOX Für die Demo Version bei pc dbox
        /// </summary>
        public void ShowDboxZwRe()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // Unlike the other dialogs, this one gets only the KasseDaten part of the context.
                DBoxZwRe zwRe = new DBoxZwRe(_MKD.KasseDaten);
                zwRe.ShowDialog();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxZwRe", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// ShowPgm - Neue DboxProgram zur Artikelerstellung
        /// Die Positionen des Artikels sowie der eingegebene Aufdruck werden gesetzt
        /// </summary>
        public void ShowPgm()
        {
            try
            {
                keyboardhook.Stop();
                tmTg.Enabled = false;
                // The article dialog returns its result through the public uebergabe string, which
                // is read after ShowDialog returns.
                DboxPGMArtikel pgmArt = new DboxPGMArtikel(_MKD);
                pgmArt.ShowDialog();

                // btnStorePGMArtikel is the article button whose caption is rebuilt below. When it
                // is null nothing is labelled, but the finally block still resets the quantity
                // input.
                if (btnStorePGMArtikel == null)
                {
                    return;
                }

                // uebergabe is split on '|'. Field 0 is the article name, fields 1 and 2 are
                // 1-based positions where the name wraps to a new line, and the price in cents
                // sits at index prEbene + 3. For example, with prEbene 0 and field 3 "1250", the
                // price is 12.50, formatted with the current culture's decimal separator.
                if (!String.IsNullOrEmpty(pgmArt.uebergabe))
                {
                    string strart = pgmArt.uebergabe;
                    string[] data = strart.Split('|');
                    string cPrAnz = data[0].Trim();//Artikelname
                    // i3Enter is the first break position (from field 1) and i2Enter the second
                    // (from field 2).
                    int i1Enter = int.Parse(data[1]);
                    int i2Enter = int.Parse(data[2]);
                    int i3Enter = int.Parse(data[1]);
                    double price = (double.Parse(data[pgmArt.prEbene + 3].Trim()) / 100);
                    string cPreis = String.Format("{0:F2}", price);

                    // For this table type, the caption's price text is replaced by the "einheit"
                    // column of the article rows whose arnr matches the button's Tag. When several
                    // rows match, the last non-empty value wins.
                    if (tiFassung)
                    {
                        DataRow[] arts = clsVariablen.tabArtikel.Select("arnr LIKE '" + btnStorePGMArtikel.Tag.ToString() + "'");
                        if(arts != null)
                        {
                            foreach (DataRow r in arts)
                            {
                                if(!String.IsNullOrEmpty(r["einheit"].ToString()))
                                {
                                    cPreis = r["einheit"].ToString();
                                }
                            }
                        }

                    }
                    // Break positions past the end of the name become 0. A second break is dropped
                    // when there is no first break or when it does not come after the first. For
                    // example, with name length 14, field 1 = 8 and field 2 = 4, the check i2Enter
                    // <= i3Enter sets i2Enter to 0, which leaves one break.
                    if(cPrAnz.Length < i3Enter) i3Enter = 0;
                    if (cPrAnz.Length < i2Enter) i2Enter = 0;

                    if ((i3Enter == 0 && i2Enter > 0) || (i2Enter <= i3Enter))
                    {
                        i2Enter = 0;
                    }

                    // With no breaks, the caption is the name and the price on two lines.
                    if (i3Enter == 0 && i2Enter == 0)
                    {
                        btnStorePGMArtikel.Text = cPrAnz.Trim() + Environment.NewLine +
                            cPreis;
                    }
                    else
                    {
                        // With one break, the name is cut before the character at position
                        // i3Enter. For example, "Schweinebraten" with i3Enter 8 becomes "Schwein",
                        // "ebraten" and then the price.
                        if (i3Enter > 0 && i2Enter == 0)
                        {

                            if (i3Enter > cPrAnz.Length)
                                btnStorePGMArtikel.Text = cPrAnz.Trim() + Environment.NewLine +
                                 cPreis;
                            else
                                btnStorePGMArtikel.Text = cPrAnz.Substring(0, i3Enter - 1).Trim() + Environment.NewLine +
                                cPrAnz.Substring(i3Enter - 1).Trim() + Environment.NewLine +
                                  cPreis;

                        }
                        else
                        {
                            // With two breaks, the name is split into three parts. For example,
                            // with name "AAAABBBBCCCC", i3Enter 5 and i2Enter 9: iSubErg is 4, the
                            // parts are Substring(0,4) "AAAA", Substring(4,4) "BBBB" and
                            // Substring(8) "CCCC", followed by the price line.
                            int iSubErg = i2Enter - i3Enter;
                            string cTeil1 = cPrAnz.Substring(0, i3Enter - 1);
                            string cTeil2 = cPrAnz.Substring(i3Enter - 1, iSubErg);
                            string cTeil3 = cPrAnz.Substring(i2Enter - 1);

                            btnStorePGMArtikel.Text = cTeil1.Trim() + Environment.NewLine +
                                cTeil2.Trim() + Environment.NewLine +
                                cTeil3.Trim() + Environment.NewLine +
                                cPreis;
                        }
                    }

                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowPgm", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
            finally
            {
                // The finally block runs on every exit, including the early return for a null
                // button and any caught exception, so the pending quantity input is always
                // cleared.
                ResetMengenEingabe();
            }
        }

        /// <summary>
        /// RefreshPreise - Gibt die Preise auf den PC DBOX Button wieder
        /// Funktion bei Sonderpreisen und retrozahlen
        /// </summary>
        public void RefreshPreise()
        {
            try
            {
                // The article grid is redrawn unless the program mode bPgm is on and no Sparte
                // click is pending. The pending-click flag is consumed here so it triggers only
                // one redraw.
                if (!bPgm || bPgmSparteClick)
                {
                    bPgmSparteClick = false;
                    DisplayArtikel(arSparteDisp, arNextSite);
                }

                // Ends the price refresh: the loading and refresh flags are cleared, the keyboard
                // hook is restarted, and chip polling is turned back on.
                isLoading = false;
                keyboardhook.Start();
                isPreiseRefreshAktiv = false;
                SetPollingModeChipLeser();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "RefreshPreise", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }
        /// <summary>
        /// RefreshBonierungen - Pos. Aktualisieren
        /// </summary>
        public void RefreshBonierungen()
        {
            try
            {
                // Any in-progress action flag, or a refresh forced through clsVariablen, reloads
                // the booked positions. Otherwise the input box is focused, and when the key lock
                // is active, its port is open and no key is in the lock, the logoff button's text
                // number is sent and the window closes.
                if (isStornoAktiv || isBonierungAktiv || isUpDown || isChipPolling ||clsVariablen.forceRefreshBonierungen)
                {
                    clsVariablen.forceRefreshBonierungen = false;
                    RefreshBonierteArtikel(false);
                }
                else
                {
                    txtEingabe.Focus();

                    if (_MKD.KasseDaten.SchlossAktiviert)
                    {
                        if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                        {
                            if (!clsVariablen.isKeyOnSchloss)
                            {
                                KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(btnAbmelden), _MKD.WS);
                                Close();
                            }
                        }
                    }
                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "RefeshBonierungen", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
            finally
            {
                // Chip-button state is reset only when chip polling is configured; vglchipbenutzer
                // returns to 0 so the next chip read is not compared against the previous user.
                if (isChipButtonPressed && _MKD.KasseDaten.ChipPolling)
                {
                    chipPres = false;
                    isChipButtonPressed = false;
                    SetPollingModeChipLeser();
                    vglchipbenutzer = 0;
                }

                //05.02.2015 Chipbutton wieder freigeben
                _MKD.KasseDaten.IsChipButtonBoniersystem = false;
                clsVariablen.IsChipStatusAktiv = false;

                isChipButtonDisabledValueTooSmall = false;
                isChipPolling = false;
                isBonierungAktiv = false;
                isMBAktiv = false;
                isStornoAktiv = false;
                isUpDown = false;
                vglDateTime = System.DateTime.Now;
                clsVariablen.isButtonAktiv = false;
                //19.09.2014
                if (!keyboardhook.IsStarted) keyboardhook.Start();
                // Invalidate(true) marks the form and its children as needing a repaint, and
                // Refresh paints them at once instead of waiting for the message loop.
                this.Invalidate(true);
                this.Refresh();
            }
        }

        /// <summary>
        /// 08.09.2011 Kopiert
        /// ShowArText - Rechnungsarten der Tti werden eingeblendet
        /// </summary>
        public void ShowArText()
        {
            try
            {
                tmTg.Enabled = false;
                // Opens the same price dialog as ShowPreis, in the mode selected by the extra true
                // argument. This path disables only the timer, not the keyboard hook.
                showDboxPreis = new DboxPreis(_MKD, true);
                showDboxPreis.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowArText", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }
        //Tisch Teilen neue Kopiert
        public void ShowRechnungTeilen()
        {
            try
            {
                tmTg.Enabled = false;
                frmRechnungTeilen f = new frmRechnungTeilen(_MKD);
                // CenterParent centres the dialog on the owner passed to ShowDialog.
                f.StartPosition = FormStartPosition.CenterParent;
                f.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowRechnungTeilen", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// ShowDboxMengeSplitten - Öffnet ein Fenster wie bei der ET-Maske
        /// mit der man die Menge einer Posiotion splitten kann
        /// 13.10.2011 Aus MaskeSrc geholt
        /// </summary>
        public void ShowDboxMengeSplitten()
        {
            try
            {
                // Only the idle timer is stopped here; the keyboard hook keeps running while the
                // split dialog is open.
                tmTg.Enabled = false;
                DboxMengeSplitten frm = new DboxMengeSplitten(_MKD);
                frm.ShowDialog(this.Owner);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowDboxMengeSplitten", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void RefreshSutisch()
        {
            try
            {
                // The sign comes from field 0 and the amount in cents from field 1 of the split
                // Daten2 record. For example, "-" and "1999" give -19.99. The value is only stored
                // in vglSutisch with isRefreshSutisch set; RefreshSutisch2 shows it later.
                string[] temp = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
                double d = double.Parse(temp[1]) / 100d;
                if (temp[0].Trim() == "-")
                {
                    d = d * -1;
                }
                vglSutisch = clsHelpFunc.FormatDouble2(d);
                isRefreshSutisch = true;
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "RefreshSutisch", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        public void RefreshSutisch2()
        {
            // The stored total is shown when present, otherwise the zero text. vglSutisch is then
            // cleared, so a second call without a new RefreshSutisch shows zero.
            if (!String.IsNullOrEmpty(vglSutisch)) lblSuTisch.Text = vglSutisch;
            else lblSuTisch.Text = clsVariablen.SetToNull2NachKomma;
            vglSutisch = string.Empty;

            if (_MKD.KasseDaten.ChipPolling)
            {
                //09.01.2015
                isChipButtonDisabledValueTooSmall = false;
            }
        }
        /// <summary>
        /// ShowArDisp Öffnet die Artikeldbox
        /// </summary>
        public void ShowArDisp()
        {

            // The article dialog is always opened with parameter 0.
            int arParz = 0;

            try
            {
                keyboardhook.Stop();
                DboxArDisp AD = new DboxArDisp(_MKD, this, arParz);
                AD.ShowDialog();
                // After the article dialog closes, the pending quantity is cleared and the
                // keyboard hook that was stopped above is restarted.
                ResetMengenEingabe();
                keyboardhook.Start();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "ShowArDisp", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// lstPositionen_Click - Bestimmt die aktuelle Position
        /// Zum löschen, ändern ...
        /// </summary>
        private void lstPositionen_Click(object sender, EventArgs e)
        {
            try
            {
                if (lstPositionen.SelectedItems.Count > 0)
                {
                    // In edit mode, a click only tells the till which row is meant and sets
                    // isEditSelected, so the next ShowDboxAenderung does not reload the list over
                    // the selection.
                    if (isAenderungWasAktiv)
                    {
                        KassePelrivexFilePCOM.WriteKasseFile("SELECT", GetZeilenummer(), _MKD.WS);
                        isEditSelected = true;
                        return;
                    }

                    // A non-zero number typed in txtEingabe is booked on the clicked row; zero or
                    // unparsable text does nothing. The sign travels separately, and the magnitude
                    // goes in thousandths padded to 8 digits. For example, a typed 2.5 is sent as
                    // "+", then "00002500", then the row number, joined by sDel.
                    double dCheck = 0;
                    if (Double.TryParse(txtEingabe.Text, out dCheck))
                    {
                        if (dCheck != 0)
                        {
                            string vz = "+";
                            if (dCheck < 0)
                            {
                                dCheck = dCheck * -1;
                                vz = "-";
                            }
                            int iCheck = Math.Abs((int)(dCheck * 1000));
                            string sDaten = vz + sDel + String.Format("{0:D8}", iCheck) + sDel + GetZeilenummer();
                            KassePelrivexFilePCOM.WriteKasseFile("ITEMBON", sDaten, _MKD.WS);
                            // Setting isBonierungAktiv makes the next RefreshBonierungen reload
                            // the list and then clear the flag.
                            isBonierungAktiv = true;
                            ResetMengenEingabe();
                        }
                    }
                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "lstPositionen_Click", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }

        }

        /// <summary>
        /// lstPositionen_SelectedIndexChanged - Regiestriert die
        /// geänderte DataPosition die bearbeitet werden soll
        /// </summary>
        private void lstPositionen_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstPositionen.SelectedItems.Count > 0)
            {
                // On the first selection (iPosIndex -1) there is no earlier row to recolour.
                // Otherwise the previously selected row's text colour is set back to black before
                // the new index and the row's Tag (aktTiPos) are remembered.
                if (iPosIndex == -1)
                {
                    iPosIndex = lstPositionen.SelectedItems[0].Index;
                }
                else
                {
                    lstPositionen.Items[iPosIndex].ForeColor = Color.Black;
                }
                iPosIndex = lstPositionen.SelectedItems[0].Index;
                aktTiPos = lstPositionen.SelectedItems[0].Tag.ToString();
            }            
        }

        /// <summary>
        /// Bonfenster_Activated - Standartmethode bei Formeaktivierung
        /// </summary>
        private void DboxBonieren_Activated(object sender, EventArgs e)
        {
            try
            {
                // Reopens the lock port and its timer that ShowDboxAenderung closes, so the key
                // lock is watched again whenever the form regains activation.
                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    if (!_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Open();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = true;
                    }
                }

                tmClickBuffer.Enabled = true;

                // The 60-second auto-close runs only when KasseDaten.Tischnacheinerminuteverlassen
                // is set, and the idle window is measured from now.
                if (_MKD.KasseDaten.Tischnacheinerminuteverlassen)
                {
                    tmTg.Enabled = true;
                    vglDateTime = System.DateTime.Now;
                }
                txtEingabe.Focus();
                clsVariablen.isButtonAktiv = false;
            }
            catch (Exception E)
            {
                // This handler only writes the log file and shows no message box, so activation
                // errors stay silent for the user.
                WriteLog.WriteLogFile("Bonfenster_Activated " + E.Message);
            }
        }

        /// <summary>
        /// DboxBonieren_FormClosed - Standartmethode
        /// </summary>
        private void DboxBonieren_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Closing clears the shown flag and stops the idle timer so tmTg_Tick cannot call
            // Close on a form that is already closed.
            isWindowShown = false;
            tmTg.Enabled = false;
        }

        /// <summary>
        /// tmTg_Tick - Beendet die Tischanzeige wenn innerhalb von 60 Sekunden
        /// keine Aktion passiert ist
        /// </summary>
        private void tmTg_Tick(object sender, EventArgs e)
        {
            // The check runs on every tick, so the close happens on the first tick at or after 60
            // seconds since vglDateTime. The till gets the text number of btnTi first, and the
            // timer is stopped before Close.
            if ((DateTime.Now - vglDateTime).TotalSeconds >= 60)
            {
                KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR" + GetTextNrButton(btnTi), _MKD.WS);
                tmTg.Enabled = false;
                Close();
            }
        }

        /// <summary>
        /// btnEditSplitten_Click - Startet Splittenbutton
        /// </summary>
        private void btnEditSplitten_Click(object sender, EventArgs e)
        {
            // Sends only the command word; the till does the split using the position it already
            // has selected.
            KassePelrivexFilePCOM.WriteKasseFile("SPLITTEN", _MKD.WS);
        }

        /// <summary>
        /// btnEditRetrLoeschen_Click
        /// Löscht einen Retrolisteneintrag
        /// </summary>
        private void btnEditRetrLoeschen_Click(object sender, EventArgs e)
        {
            // Like splitting, this sends a bare command that acts on the till's current selection.
            KassePelrivexFilePCOM.WriteKasseFile("LOERETR", _MKD.WS);
        }

        /// <summary>
        /// btnEditAbbrechen_Click - Bricht etwas ab
        /// </summary>
        private void btnEditAbbrechen_Click(object sender, EventArgs e)
        {
            // Sends the cancel command and closes the window; txtEditRetr_KeyDown reuses this
            // handler for the Escape key.
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }

        /// <summary>
        /// txtRetr_Enter
        /// </summary>
        private void txtRetr_Enter(object sender, EventArgs e)
        {
            // Whichever editor box gains focus becomes the target of the on-screen keyboard.
            extBoxAend = (TextBox)sender;
        }

        /// <summary>
        /// btnSpace_Click - Eingabe
        /// </summary>
        private void btnSpace_Click(object sender, EventArgs e)
        {
            // The button's Tag picks the action. "clear" (case-insensitive) empties the target
            // according to the target's own Tag: A and D become empty, B the three-decimal zero, C
            // the two-decimal zero, and the text is then selected. "space" and "back" send those
            // keys, and any other button types its own caption, in upper case while umschalt is
            // on.
            Button btn = (Button)sender;
            if (btn.Tag != null)
            {
                if (btn.Tag.ToString().ToLower() == "clear")
                {
                    extBoxAend.Focus();
                    if (extBoxAend.Tag.ToString() == "A")
                    {
                        extBoxAend.Text = String.Empty;
                    }
                    if (extBoxAend.Tag.ToString() == "B")
                    {
                        extBoxAend.Text = clsVariablen.SetToNull3NachKomma;// "0.000";
                    }
                    if (extBoxAend.Tag.ToString() == "C")
                    {
                        extBoxAend.Text = clsVariablen.SetToNull2NachKomma;// "0.00";
                    }
                    if (extBoxAend.Tag.ToString() == "D")
                    {
                        extBoxAend.Text = string.Empty;
                    }
                    extBoxAend.SelectionStart = 0;
                    extBoxAend.Select(0, extBoxAend.Text.Length);
                    return;
                }
            }
            // The target box is focused before SendKeys, because SendKeys delivers keystrokes to
            // whichever control has focus.
            extBoxAend.Focus();
            if (btn.Tag != null)
            {
                if (btn.Tag.ToString() == "space")
                {
                    SendKeys.Send(" ");
                    return;
                }
                else if (btn.Tag.ToString() == "back")
                {
                    SendKeys.Send("{BACKSPACE}");
                    return;
                }
            }

            if (umschalt)
            {
                SendKeys.Send(btn.Text.ToUpper());
            }
            else
            {
                SendKeys.Send(btn.Text.ToLower());
            }
        }

        /// <summary>
        /// btnEditOK_Click - Schließt die Änderung mit OK ab
        /// </summary>
        private void btnEditOK_Click(object sender, EventArgs e)
        {
            String sDaten = String.Empty;
            string vz = "+";
            string selW2 = string.Empty;
            try
            {
                // The sign goes in its own field and the quantity as an absolute number of
                // thousandths padded to 7 digits; the price goes in cents padded to 7 digits. For
                // example, 1.5 and 3.20 give "0001500" and "0000320". A negative price keeps its
                // minus sign inside the price field.
                if (double.Parse(txtEditMenge.Text) < 0) vz = "-";

                int iMenge = Math.Abs((int)Math.Round(double.Parse(txtEditMenge.Text) * 1000, 3));
                int iPreis = (int)Math.Round(double.Parse(txtEditPreis.Text) * 100, 2);

                if (iMenge < 0) iMenge = iMenge * -1;
                string menge = String.Format("{0:D7}", iMenge);
                string preis = String.Format("{0:D7}", iPreis);
                // The "Preis" placeholder means no price level was chosen, so an empty value is
                // sent.
                if (cboEditPreis.Text != "Preis")
                {
                    selW2 = cboEditPreis.Text;
                }
                // The field order is retro text, sign, quantity, price, description, price level,
                // separated by '|'. btnSchließen_Click builds the same payload.
                sDaten = txtEditRetr.Text + "|" + vz + "|" + menge + "|" + preis + "|" + txtEditBez.Text.Trim() + "|" + selW2;
                // "OK" leaves the form open; btnSchließen_Click sends the same data as "BEENDEN"
                // and then closes.
                KassePelrivexFilePCOM.WriteKasseFile("OK", sDaten, _MKD.WS);
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "btnEditOK_Click", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// btnUmschalt_Click - Setzt ob mit Groß- oder Kleinbuchstaben getippt wird.
        /// </summary>
        private void btnUmschalt_Click(object sender, EventArgs e)
        {

            // Toggles upper-case typing for btnSpace_Click and shows the state by colouring the
            // button red; oldColor restores the normal look.
            if (umschalt)
            {
                umschalt = false;
                btnUmschalt.BackColor = oldColor;
            }
            else
            {
                umschalt = true;
                btnUmschalt.BackColor = Color.Red;
            }

        }

        /// <summary>
        /// btnEditPlusMinus_Click - Setzt Plus-Minus Zeichen auf ausgewählte Textbox
        /// </summary>
        private void btnEditPlusMinus_Click(object sender, EventArgs e)
        {
            try
            {
                // Only boxes tagged B or A react: B gets a minus typed, A a plus. Any other target
                // ignores the button.
                if (extBoxAend.Tag.ToString() == "B")
                {
                    extBoxAend.Focus();
                    SendKeys.Send("-");
                }
                if (extBoxAend.Tag.ToString() == "A")
                {
                    extBoxAend.Focus();
                    SendKeys.Send("+");
                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "btnEditPlusMinus_Click", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// btnSchließen_Click - Bediener Abmeldungumeldungsbutton
        /// </summary>
        private void btnSchließen_Click(object sender, EventArgs e)
        {

            String sDaten = String.Empty;
            string vz = "+";
            string selWert = string.Empty;

            try
            {
                // The payload is built exactly as in btnEditOK_Click, but it is sent as "BEENDEN"
                // and the window closes afterwards.
                if (double.Parse(txtEditMenge.Text) < 0) vz = "-";

                int iMenge = Math.Abs((int)Math.Round(double.Parse(txtEditMenge.Text) * 1000, 3));
                int iPreis = (int)Math.Round(double.Parse(txtEditPreis.Text) * 100, 2);
                if (iMenge < 0) iMenge = iMenge * -1;
                string menge = String.Format("{0:D7}", iMenge);
                string preis = String.Format("{0:D7}", iPreis);

                if (cboEditPreis.Text != "Preis")
                {
                    selWert = cboEditPreis.Text;
                }
                sDaten = txtEditRetr.Text + "|" + vz + "|" + menge + "|" + preis + "|" + txtEditBez.Text.Trim() + "|" + selWert;


                KassePelrivexFilePCOM.WriteKasseFile("BEENDEN", sDaten, _MKD.WS);
                Close();
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "btnSchließen_Click", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// btnEditZimmer_Click - Setzt die Zimmernummer der Rechnung
        /// </summary>
        private void btnEditZimmer_Click(object sender, EventArgs e)
        {
            // The current text of the retro box is sent as the data for the "BUDISP" command.
            KassePelrivexFilePCOM.WriteKasseFile("BUDISP", txtEditRetr.Text, _MKD.WS);
        }
 
        /// <summary>
        /// btnKarte_Click
        /// </summary>
        private void btnKarte_Click(object sender, EventArgs e)
        {
            // Each in-progress flag that is still set is logged before the card dialog opens.
            if (isBonierungAktiv) WriteLog.WriteLogFile("isBonierungAktiv=true");
            if (isStornoAktiv) WriteLog.WriteLogFile("isStornoAktiv=true");
            if (isUpDown) WriteLog.WriteLogFile("isUpDown=true");
            if (isPreiseRefreshAktiv) WriteLog.WriteLogFile("isPreisRefreshAktiv=true");
            if (isLoading) WriteLog.WriteLogFile("isLoading=true");
            if (lockReadChip) WriteLog.WriteLogFile("lockReadChip=true");
            if (isChipPolling) WriteLog.WriteLogFile("isChipPolling=true");
            try
            {
                // The operator type passed to the card dialog is 1 for a Fassung table and 0
                // otherwise.
                int bedType = 0;
                if (isFassungsTisch) bedType = 1;
                tmTg.Enabled = false;
                DboxZlDisp f = new DboxZlDisp(_MKD, bedType);
                f.ShowDialog(this.Owner);
                // Only an OK result sends the chosen card under text number 07 for
                // clsVariablen.Workstation, clears the stored Sparte button and closes the window;
                // any other result just resets the quantity input.
                DialogResult res = f.ClosingResult;
                if(res == DialogResult.OK)
                {                    
                    KassePelrivexFilePCOM.WriteKasseFile("PBTXTNR07", f.selectedKarte, clsVariablen.Workstation);
                    clsVariablen.BonierSparteButton = null;
                    Close();
                }
                else
                {
                    ResetMengenEingabe();
                }
            }
            catch (Exception E)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(E, "btnKarte_Click", E.Message, "DboxBonieren"));
                MessageBox.Show(E.Message);
            }
        }

        /// <summary>
        /// txtEditRetr_MouseClick
        /// </summary>
        private void txtEditRetr_MouseClick(object sender, MouseEventArgs e)
        {
            ((TextBox)sender).SelectionStart = 0;
            ((TextBox)sender).Select(0, ((TextBox)sender).Text.Length);
        }

        /// <summary>
        /// cboEditPreis_Click - Öffnet die Combobox
        /// </summary>
        private void cboEditPreis_Click(object sender, EventArgs e)
        {
            // A single click opens the drop-down list directly instead of waiting for the arrow to
            // be pressed.
            cboEditPreis.DroppedDown = true;
        }

        /// <summary>
        /// txtEditRetr_KeyDown - Übermittelt eine Abbruch
        /// </summary>
        private void txtEditRetr_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape in the retro box behaves like the cancel button: it sends "C" and closes the
            // window.
            if (e.KeyCode == Keys.Escape)
            {
                btnEditAbbrechen_Click(sender, new EventArgs());
            }
        }
    }
}
