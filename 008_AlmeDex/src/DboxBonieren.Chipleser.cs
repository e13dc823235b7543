/*
 * Polls a chip reader from a timer and drives the booking form from what it finds. The reader is
 * picked by the trimmed KasseDaten.Chipleser letter. SetPollingModeChipLeser starts tgChipleser at
 * 100 ms and DisablePollingModeChipLeser stops it. Each tick reads the chip's user number and
 * balance, checks them against clsVariablen.tabChipDetails through CheckChip and against the table
 * total in lblSuTisch, then enables or disables btnZwBon. Chip state goes to the till through
 * KassePelrivexFilePCOM.WriteKasseFile as CHIPSTATUS, OK or C records, and ChipAbbuchen writes a
 * new chip value and reads it back to confirm it. Form fields such as vglchipbenutzer, chipValue,
 * isChipStatusSent and isChipButtonDisabledValueTooSmall carry state from one tick to the next.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using MouseKeyboardLibrary;

using System.IO.Ports;

using Pervasive.Data.SqlClient;

using System.Management;




namespace AlmeDex
{
    using MProtocol;
    
    public partial class DboxBonieren : Form
    {
        private void cboEditPreis_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Leaving the form stops every background input source: the tmTg timer, the global
        /// keyboard hook, chip polling and the click buffer timer.
        /// </summary>
        private void DboxBonieren_Deactivate(object sender, EventArgs e)
        {
                tmTg.Enabled = false;
                keyboardhook.Stop();
                // DisablePollingModeChipLeser also clears isChipStatusSent, so the next chip seen
                // after reactivation is reported to the till again.
                DisablePollingModeChipLeser();
                tmClickBuffer.Enabled = false;
        }

        private void DboxBonieren_Resize(object sender, EventArgs e)
        {
        }

        private void lstPositionen_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
        }
        private void lstPositionen_MouseClick(object sender, MouseEventArgs e)
        {
        }

        private void lstPositionen_MouseUp(object sender, MouseEventArgs e)
        {
            // After a click that leaves nothing selected, the last position is selected so that a
            // position is always marked while the list has items.
            if (lstPositionen.Items.Count > 0)
            {
                if(lstPositionen.SelectedItems.Count == 0)
                {
                    lstPositionen.Items[lstPositionen.Items.Count - 1].Selected = true;
                }
            }
            // Focus goes back to the open change box when a change was active, otherwise to the
            // input field with its whole text selected, so the next typed entry replaces it.
            if (isAenderungWasAktiv == true)
            {
                if (extBoxAend != null)
                    extBoxAend.Focus();
            }
            else
            {
                this.txtEingabe.Focus();
                this.txtEingabe.SelectionStart = 0;
                this.txtEingabe.Select(0, txtEingabe.Text.Length);
            }
        }

        /// <summary>
        /// Gibt den Chipstatus zurück
        /// 0 => Keine Chipdaten vorhanden
        /// 1 => Nicht vorhanden oder gesperrt
        /// 2 => Abbuchen
        /// 3 => Gültig
        /// </summary>
        /// <returns></returns>
        private int CheckChip(long chipnr)
        {
            // A null or empty detail table gives 0, meaning no chip data is available at all.
            if (clsVariablen.tabChipDetails != null)
            {
                if (clsVariablen.tabChipDetails.Rows.Count > 0)
                {
                    // Builds a DataTable filter expression, for example "chipnr = 4711", so only
                    // rows for this chip are returned.
                    DataRow[] dr = clsVariablen.tabChipDetails.Select("chipnr = " + chipnr.ToString());

                    // Chip data exists but this number is not in it, so the chip is treated as
                    // unknown, which has the same code as blocked.
                    if (dr.GetLength(0) == 0)
                    {
                        return 1;
                    }

                    foreach (DataRow rw in dr)
                    {
                        // The first row whose chipnr text equals the number decides the result.
                        // The blocked flag is tested first, so a blocked chip gives 1 even if its
                        // abbuchen flag is set.
                        if (rw["chipnr"].ToString() == chipnr.ToString())
                        {
                            if (rw["gesperrt"].ToString() == "1") { return 1; }
                            else
                                if ((rw["abbuchen"].ToString() == "1") || (rw["abbuchen"].ToString() == "2")) { return 2; }
                                else { return 3; }
                        }
                    }
                }
            }
            // Also reached when the filter returns rows but none matches the string comparison
            // above.
            return 0;
        }

        /// <summary>
        /// Ermittelt ob der Name für einen bestimmten Chip gespeichert ist.
        /// </summary>
        /// <returns></returns>
        private string GetChipDetails(long chipnr)
        {

            // Uses the same lookup as CheckChip, but returns text instead of a status code.
            if (clsVariablen.tabChipDetails != null)
            {
                if (clsVariablen.tabChipDetails.Rows.Count > 0)
                {
                    DataRow[] dr = clsVariablen.tabChipDetails.Select("chipnr = " + chipnr.ToString());

                    if (dr.GetLength(0) == 0)
                    {
                        return string.Empty;
                    }

                    foreach (DataRow rw in dr)
                    {
                        if (rw["chipnr"].ToString() == chipnr.ToString())
                        {
                            // The result joins name and persnr with a pipe, for example "Gast|42".
                            // An unknown chip or a missing table gives an empty string.
                            return rw["name"].ToString() + "|" + rw["persnr"].ToString();
                        }
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Buchen der Summe auf dem Chip über den Schipleser
        /// </summary>
        public void ChipAbbuchen()
        {
            string errmsg = string.Empty;
            
            string[] split;
            uint uiSnr;
            uint uiWert;
            
            // Only readers M and E can write a value. G and S do nothing, so no reply is written
            // to the till for them.
            switch(_MKD.KasseDaten.Chipleser.Trim())
            {
                case "M":
						// Daten2 is split by clsHelpFunc.SplittStringData. Element 0 must be the
						// chip serial number and element 1 the new value. uint.Parse throws on
						// text that is not an unsigned integer, and that exception is not caught
						// here.
						split = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
						uiSnr = uint.Parse(split[0].Trim());
						// The write only goes ahead if the chip on the reader has the expected
						// serial number. Otherwise a generic retry question is sent with code C.
						if (clsVariablen.m_mprChipLeser.CheckSnr(uiSnr))
						{
							uiWert = uint.Parse(split[1].Trim());
							// A true result from SetVend counts as a failure. The break leaves the
							// whole switch, so no read-back is tried.
							if (clsVariablen.m_mprChipLeser.SetVend(uiWert))
							{
								errmsg = "Beim Abbuchen ist ein Fehler aufgetreten! Vorgang wiederholen?";
								KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
								break;
							}
							// After writing, the chip is read again. ReadVend also reports failure
							// with true.
							if (clsVariablen.m_mprChipLeser.ReadVend())
							{
								errmsg = "Beim Lesen der Wertkarte ist ein Fehler aufgetreten. Vorgang wiederholen?";
								KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
							}
							else
							{
								// Success is confirmed only when the value read back equals the
								// value written, for example 1500 written and 1500 read. Only then
								// is OK written to the till.
								if (uiWert == clsVariablen.m_mprChipLeser.UIntValue)
								{
                                    lblGastname.Text = "Wert wurde erfolgreich verändert!";
                                    KassePelrivexFilePCOM.WriteKasseFile("OK", _MKD.WS);
								}
								else
								{
									// On a mismatch the till gets code C with the value actually
									// found on the chip, so the operator can decide whether to
									// repeat.
									errmsg = string.Format("Der aktuelle Wert auf dem Chip {0} stimmt nicht mit dem neuen Wert überein. Vorgang wiederholen?", clsVariablen.m_mprChipLeser.StrValue);
									KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
								}
							}
						}
						else
						{
							errmsg = "Ein Fehler ist aufgetreten: Wollen sie den Vorgang wiederholen?";
							KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
						}
                    break;
                case "G":
                    break;
                case "E": 
                    // Same sequence as for reader M, using the m_ChipEvis object. The value read
                    // back is compared through its Value property.
                    split = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
                    uiSnr = uint.Parse(split[0].Trim());
                    if (clsVariablen.m_ChipEvis.CheckSnr(uiSnr))
                    {
                        uiWert = uint.Parse(split[1].Trim());
                        // Here the failure branch uses else instead of break, so the read-back
                        // runs only after a successful write.
                        if (clsVariablen.m_ChipEvis.SetVend(uiWert))
                        {
                            errmsg = "Beim Abbuchen ist ein Fehler aufgetreten! Vorgang wiederholen?";
                            KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
                        }
                        else
                        {
                            if (clsVariablen.m_ChipEvis.ReadVend())
                            {
                                errmsg = "Beim Lesen der Wertkarte ist ein Fehler aufgetreten. Vorgang wiederholen?";
                                KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
                            }
                            else
                            {
                                if (uiWert == clsVariablen.m_ChipEvis.Value)
                                {
                                    this.lblGastname.Text = "Wert wurde erfolgreich verändert!";
                                    KassePelrivexFilePCOM.WriteKasseFile("OK", _MKD.WS);
                                }
                                else
                                {
                                    errmsg = "Der aktuelle Wert auf dem Chip " + clsVariablen.m_ChipEvis.StrValue + " stimmt nicht mit dem neuen Wert überein. Vorgang wiederholen?";
                                    KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
                                }
                            }
                        }
                    }
                    else
                    {
                        errmsg = "Ein Fehler ist aufgetreten: Wollen sie den Vorgang wiederholen?";
                        KassePelrivexFilePCOM.WriteKasseFile("C", errmsg, _MKD.WS);
                    }
                    break;
                case "S":
                    break;
            }
        }

        /// <summary>
        /// Beenden der Polling Methode
        /// </summary>
        private void DisablePollingModeChipLeser()
        {
            // Cleared before the polling check, so this reset happens even when polling is
            // switched off.
            this.isChipStatusSent = false;
            if (_MKD.KasseDaten.ChipPolling == true)
            {
                switch (_MKD.KasseDaten.Chipleser.Trim())
                {
                    case "M":
                        // Readers M and E share tgChipleser. Stopping it ends the tick-driven
                        // polling, and isChipButtonPressed is set to true.
                        this.tgChipleser.Interval = 100;
                        this.tgChipleser.Enabled = false;
                        this.tgChipleser.Stop();
                        this.lblChip.Text = string.Empty;
                        isChipButtonPressed = true;
                        break;
                    case "G":
                        break;
                    case "E":
                        this.tgChipleser.Interval = 100;
                        this.tgChipleser.Enabled = false;
                        this.tgChipleser.Stop();
                        this.lblChip.Text = string.Empty;
                        isChipButtonPressed = true;
                        break;
                    case "S":
                        // Reader S is not timer driven. Its own object is told to stop polling,
                        // and the null check covers a reader object that was never created.
                        if(clsVariablen.m_ChipSipass != null)
                            clsVariablen.m_ChipSipass.StopPolling();
                        break;
                }
            }
        }

        /// <summary>
        /// Aufruf der Polling Methode
        /// </summary>
        private void SetPollingModeChipLeser()
        {
            // No polling while product info is shown, so chip reads cannot change the form
            // underneath it.
            if (this.isProduktInfoAktiv == true)
                return;
            
            if (_MKD.KasseDaten.ChipPolling == true)
            {
                switch (_MKD.KasseDaten.Chipleser.Trim())
                {
                    case "M":
                        // lockReadChip is cleared before the timer starts, so the first tick
                        // begins in the unlocked state.
                        lockReadChip = false; 
                        this.tgChipleser.Interval = 100;
                        // Ticks come every 100 ms. Each tick is a full poll of the reader, so
                        // anything done in the tick body delays the UI thread by the same amount.
                        this.tgChipleser.Start();
                        this.tgChipleser.Enabled = true;
                        this.lblChip.Text = string.Empty;
                        break;
                    case "G":
                        break;
                    case "E":
                        lockReadChip = false;
                        this.tgChipleser.Interval = 100;
                        this.tgChipleser.Start();
                        this.tgChipleser.Enabled = true;
                        this.lblChip.Text = string.Empty;
                        break;
                    case "S":
                        // Reader S is started through its own object instead of the timer.
                        if(clsVariablen.m_ChipSipass != null)
                            clsVariablen.m_ChipSipass.StartReader();
                        break;
                }
            }
        }

        private void tgChipleser_Tick(object sender, EventArgs e)
        {
            // A tick is skipped completely while booking, cancellation, up/down movement, a price
            // refresh or loading is in progress. This keeps chip state from changing in the middle
            // of those operations.
            if (this.isBonierungAktiv || this.isStornoAktiv || this.isUpDown || this.isPreiseRefreshAktiv || isLoading)
                return;
           
            // The finally block clears this flag again on every path out of the try, including the
            // early returns.
            lockReadChip = true;
           
            double tisumme = 0;

            try
            {
                // The table total is parsed from the label text using the current culture. An
                // empty or unparsable label counts as 0, so any chip balance is then enough.
                tisumme = double.Parse(this.lblSuTisch.Text);
            }
            catch
            {
                tisumme = 0;
            }
            try
            {
                if (_MKD.KasseDaten.ChipPolling == true)
                {
                    switch (_MKD.KasseDaten.Chipleser.Trim())
                    {
                        case "M":
                            // DoPoll reports whether a chip is present. The M branch then follows
                            // btnZwBon.Enabled and isChipButtonDisabledValueTooSmall as its state
                            // machine.
                            chipPres = clsVariablen.m_mprChipLeser.DoPoll();
                            if (chipPres && isChipLocked)
                            {
                                lblChip.Text = "CHIP GESPERRT";
                                return;
                            }
                            if (!chipPres)
                                isChipLocked = false;

                            // No chip, button disabled and no low-balance flag is the idle state.
                            // The labels are reset to show the reader is ready, and the tick ends.
                            if(!chipPres && !this.btnZwBon.Enabled && !isChipButtonDisabledValueTooSmall)
                            {
                                isChipButtonDisabledValueTooSmall = false;
                                vglchipbenutzer = 0;
                                this.lblChip.Text = string.Empty;
                                this.lblGastname.Text = string.Empty;
                                this.lblGastKurz.Text = string.Empty;
                                this.lblChip.Text = "CHIP-Leser bereit";
                                return;
                            }
                            if (!isChipButtonDisabledValueTooSmall)
                            {
                                if (chipPres && !this.btnZwBon.Enabled )
                                {
                                    // Data is read only while the button is still disabled. Once a
                                    // chip has enabled it, later ticks skip the read and only run
                                    // the balance check below.
                                    if (clsVariablen.m_mprChipLeser.ReadVend())
                                    {
                                        ShowChipMessageBox("Ein Fehler ist aufgetreten: ");
                                        btnZwBon.Enabled = false;
                                    }
                                    else
                                    {
                                        btnZwBon.Enabled = chipPres;
                                        // UserNbr is parsed to uint. The same user as on the last
                                        // tick ends the tick here, before the CheckChip evaluation
                                        // at the end of the branch.
                                        if (vglchipbenutzer == uint.Parse(clsVariablen.m_mprChipLeser.UserNbr))
                                        {
                                            return;
                                        }
                                        else
                                        {
                                            vglchipbenutzer = uint.Parse(clsVariablen.m_mprChipLeser.UserNbr);

                                            this.isChipPolling = true;
                                            // CHIPSTATUS goes to the till only once per chip.
                                            // isChipStatusSent is reset when the chip is removed
                                            // or polling is disabled.
                                            if (this.isChipStatusSent == false)
                                            {
                                                KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_mprChipLeser.GetUebergabeString(), _MKD.WS);
                                                this.isChipStatusSent = true;
                                            }

                                            this.lblGastKurz.Text = "ChipBenutzer: " + clsVariablen.m_mprChipLeser.UserNbr;
                                            this.lblGastname.Text = "Details: Preis" + clsVariablen.m_mprChipLeser.PriceList + " Guthaben: " + clsVariablen.m_mprChipLeser.StrValue;
                                            chipValue = clsVariablen.m_mprChipLeser.DblValue;
                                        }
                                    }
                                }
                                else
                                {
                                    // The chip was removed while the button was enabled. Reader
                                    // values are nulled, the empty status is sent to the till, and
                                    // all chip flags and labels are reset.
                                    if (!chipPres && this.btnZwBon.Enabled)
                                    {
                                        vglchipbenutzer = 0;
                                        this.isChipPolling = true;

                                        clsVariablen.m_mprChipLeser.SetValuesToNull();
                                        KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_mprChipLeser.GetUebergabeString(), _MKD.WS);
                                        btnZwBon.Enabled = chipPres;
                                        this.lblChip.Text = string.Empty;
                                        this.lblGastname.Text = string.Empty;
                                        this.lblGastKurz.Text = string.Empty;
                                        isChipButtonDisabledValueTooSmall = false;
                                        isChipLocked = false;
                                        this.isChipStatusSent = false;
                                    }
                                }
                            }
                            else
                            {
                                // In the low-balance state, removing the chip does the same full
                                // reset as above.
                                if (!chipPres)
                                {
                                    vglchipbenutzer = 0;
                                    this.isChipPolling = true;

                                    clsVariablen.m_mprChipLeser.SetValuesToNull();
                                    KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_mprChipLeser.GetUebergabeString(), _MKD.WS);
                                    btnZwBon.Enabled = chipPres;
                                    this.lblChip.Text = string.Empty;
                                    this.lblGastname.Text = string.Empty;
                                    this.lblGastKurz.Text = string.Empty;
                                    isChipButtonDisabledValueTooSmall = false;
                                    isChipLocked = false;
                                    this.isChipStatusSent = false;
                                }
                            }

                            if (chipPres)
                            {
                                // The status is checked using the user number stored in
                                // vglchipbenutzer. This runs on every tick the chip is present and
                                // not returned early above, so a changed table total is
                                // re-evaluated continuously.
                                int chipcheck = CheckChip(vglchipbenutzer);

                                if (chipcheck == 2)
                                {
                                    // Strictly greater means too little. For example, a total of
                                    // 12.50 against a chipValue of 10.00 disables btnZwBon, and a
                                    // total of 10.00 against 10.00 enables it. Codes 0 and 1 leave
                                    // the button unchanged.
                                    if (tisumme > chipValue)
                                    {
                                        isChipButtonDisabledValueTooSmall = true;
                                        this.btnZwBon.Enabled = false;
                                        this.lblChip.Text = "Guthaben zu gering";
                                    }
                                    else
                                    {
                                        isChipButtonDisabledValueTooSmall = false;
                                        this.btnZwBon.Enabled = true;
                                        this.lblChip.Text = "Guthaben ausreichend";
                                    }
                                }
                                else
                                    if (chipcheck == 3)
                                    {
                                        isChipButtonDisabledValueTooSmall = false;
                                        this.btnZwBon.Enabled = true;
                                        this.lblChip.Text = "Karte gültig";
                                    }
                            }
                            break;
                        case "G":
                            break;
                        case "E":
                            // In the E branch the chip is read while btnZwBon is disabled and the
                            // low-balance flag is clear. The balance check then repeats on every
                            // tick while the same chip stays on the reader.
                            chipPres = clsVariablen.m_ChipEvis.DoPoll();
                            if (chipPres)
                            {
                                if (!btnZwBon.Enabled && !this.isChipButtonDisabledValueTooSmall)
                                {
                                    // Daten auslesen
                                    if (clsVariablen.m_ChipEvis.ReadVend())
                                    {
                                        // On a read error the message box shows the reader's
                                        // ErrorStatus and the tick ends with the button disabled.
                                        ShowChipMessageBox("Ein Fehler ist aufgetreten: " + clsVariablen.m_ChipEvis.ErrorStatus.ToString());
                                        btnZwBon.Enabled = false;
                                        return;
                                    }
                                    else {
                                        WriteLog.WriteLogFile("Chipgelesen: TischSumme: " + tisumme + " ChipWert: " + clsVariablen.m_ChipEvis.StrValue + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                        
                                        chipValue = clsVariablen.m_ChipEvis.DblValue; 
                                    }
                                }
                                // Same chip as on the last tick: only the balance is checked
                                // against the current table total. The low-balance log entry is
                                // written once each time CheckChipValueTooSmall sets writeLogFile.
                                if (vglchipbenutzer == clsVariablen.m_ChipEvis.BenutzerNr)
                                {
                                    CheckChipValueTooSmall(tisumme,chipValue,vglChipChecking);
                                
                                    this.lockReadChip = false;
                                    this.isChipPolling = false;
                                    if (this.writeLogFile == true)
                                    {
                                        this.writeLogFile = false;                                        
                                        WriteLog.WriteLogFile("1. Gleiche Chipnummer: Guthaben zu gering: TischSumme: " + tisumme + " ChipWert: " + chipValue.ToString() + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                    }
                                    return;
                                }

                                // A new chip was found. Its number is remembered so the following
                                // ticks take the same-chip path above.
                                vglchipbenutzer = clsVariablen.m_ChipEvis.BenutzerNr;
                                this.isChipPolling = true;


                                //Chipinfos an den Server senden
                                if (this.isChipStatusSent == false)
                                {
                                    // isBonierungAktiv is set to true here. While it stays true,
                                    // later ticks return at the first guard of this method.
                                    clsVariablen.IsChipStatusAktiv = true;
                                    this.isChipStatusSent = true;
                                    isBonierungAktiv = true;
                                    // An unknown or blocked chip stops the timer itself, so
                                    // polling does not resume until SetPollingModeChipLeser runs
                                    // again. The button stays disabled and the label explains why.
                                    if (CheckChip(clsVariablen.m_ChipEvis.BenutzerNr) == 1)
                                    {
                                        isChipTimerStopped = true;
                                        this.tgChipleser.Stop();
                                        btnZwBon.Enabled = false;
                                        this.isChipButtonDisabledValueTooSmall = false;
                                        isChipLocked = false;
                                        vglchipbenutzer = 0;
                                        this.lockReadChip = false;
                                        this.lblChip.Text = "Chip nicht vorhanden oder gesperrt" ;
                                        this.lblGastname.Text = string.Empty;
                                        this.lblGastKurz.Text = string.Empty;
                                        // Application.DoEvents lets the label changes paint before
                                        // the till file is written and the log entry is made.
                                        Application.DoEvents();
                                        KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_ChipEvis.GetUebergabeString(), _MKD.WS);
                                        WriteLog.WriteLogFile("Neuer Chip aufgelegt: CheckChip=1 Sende Status zur kasse TischSumme: " + tisumme + " ChipWert: " + clsVariablen.m_ChipEvis.StrValue + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                        return;
                                    }
                                    else
                                    {
                                        KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_ChipEvis.GetUebergabeString(), _MKD.WS);
                                        WriteLog.WriteLogFile("Neuer Chip aufgelegt: CHIPSTATUS Sende Status zur kasse TischSumme: " + tisumme + " ChipWert: " + clsVariablen.m_ChipEvis.StrValue + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                    }
                                    // The user number, price category and balance are shown only
                                    // when the status was sent on this tick. chipValue is taken
                                    // from the reader for later balance checks.
                                    this.lblGastKurz.Text = "ChipBenutzer: " + clsVariablen.m_ChipEvis.BenutzerNr.ToString();
                                    this.lblGastname.Text = "Details: Preis" + clsVariablen.m_ChipEvis.PreisKat.ToString() + " Guthaben: " + clsVariablen.m_ChipEvis.StrValue;
                                    chipValue = clsVariablen.m_ChipEvis.DblValue;
                                }
                                else
                                {
                                    // The status was already sent for this chip, so only the
                                    // balance check runs.
                                    CheckChipValueTooSmall(tisumme, chipValue, vglChipChecking);                                    
                                    if (this.writeLogFile == true)
                                    {
                                        this.writeLogFile = false;                                        
                                        WriteLog.WriteLogFile("2. Guthaben zu gering: TischSumme: " + tisumme + " ChipWert: " + chipValue.ToString() + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                    }
                                }
                            }
                            else
                            {
                                // No chip present: reader values are always nulled. The till is
                                // told, and the log is written twice, only if a chip had enabled
                                // the button or set the low-balance flag, so an idle reader does
                                // not send repeated CHIPSTATUS records.
                                clsVariablen.m_ChipEvis.SetValuesToNull();
                                if (this.btnZwBon.Enabled || this.isChipButtonDisabledValueTooSmall)
                                {
                                    vglchipbenutzer = 0;
                                    this.isChipPolling = true;

                                    WriteLog.WriteLogFile("Kein Chip aufgelegt: TischSumme: " + tisumme + " ChipWert: " + clsVariablen.m_ChipEvis.StrValue + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                    KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", clsVariablen.m_ChipEvis.GetUebergabeString(), _MKD.WS);
                                    btnZwBon.Enabled = chipPres;
                                    this.lblChip.Text = string.Empty;
                                    this.lblGastname.Text = string.Empty;
                                    this.lblGastKurz.Text = string.Empty;
                                    isChipButtonDisabledValueTooSmall = false;
                                    isChipLocked = false;
                                    this.isChipStatusSent = false;
                                    WriteLog.WriteLogFile("Kein Chip aufgelegt: TischSumme: " + tisumme + " ChipWert: " + clsVariablen.m_ChipEvis.StrValue + " Chipnummer " + clsVariablen.m_ChipEvis.BenutzerNr.ToString());
                                }
                                // These resets run on every tick without a chip, including
                                // clearing vglChipChecking, so a chip put back on the reader is
                                // treated as new.
                                isChipButtonDisabledValueTooSmall = false;
                                isChipLocked = false;
                                this.vglchipbenutzer = 0;
                                this.lblChip.Text = string.Empty;
                                this.lblGastname.Text = string.Empty;
                                this.lblGastKurz.Text = string.Empty;
                                this.vglChipChecking = 0;
                                this.lockReadChip = false;
                                this.lblChip.Text = "CHIP-Leser bereit";
                                return;
                            }
                            break;
                        case "S":
                            break;
                    }
                }
            }
            catch
            {

            }
            finally
            {
                // Clearing the flag here covers every path out of the tick: normal end, early
                // return and exception.
                lockReadChip = false;
            }
        }

        /// <summary>
        /// Sets the low-balance state from a strict comparison. A total above the chip value
        /// disables btnZwBon and sets writeLogFile so the tick logs once. An equal or lower total
        /// enables the button. The Enabled property is only written when its value actually
        /// changes.
        /// </summary>
        private void CheckChipValueTooSmall(double tisumme, double chipvalue,int chipRetval)
        {
            if (tisumme > chipvalue)
            {
                isChipButtonDisabledValueTooSmall = true;
                if (this.btnZwBon.Enabled)
                    this.btnZwBon.Enabled = false;
                this.lblChip.Text = "Guthaben zu gering";
                this.writeLogFile = true;
            }
            else
            {
                isChipButtonDisabledValueTooSmall = false;
                if (!this.btnZwBon.Enabled)
                    this.btnZwBon.Enabled = true;
                this.lblChip.Text = "Guthaben ausreichend";
            }
        }
        private void ShowChipMessageBox(string message)
        {
            // While a modal box is open, the SerialPortSchloss port is closed and TmSchlossTimer
            // is disabled, so neither is used during the dialog.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    _MKD.KasseDaten.SerialPortSchloss.Close();

                _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
            }

            frmShowMessageBox DBMessage = new frmShowMessageBox(message);
            DBMessage.ShowDialog();

            // After the dialog, the port is reopened. The timer is re-enabled only inside the
            // branch that reopens the port.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (!_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Open();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = true;
                }

            }

        }

        /// <summary>
        /// This overload shows a titled box with the given buttons and returns the dialog result
        /// directly to the caller. It also closes SerialPortSchloss and disables TmSchlossTimer
        /// beforehand.
        /// </summary>
        private DialogResult ShowChipMessageBox(string message, MessageBoxButtons buttons)
        {
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    _MKD.KasseDaten.SerialPortSchloss.Close();

                _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
            }

            frmShowMessageBox DBMessage = new frmShowMessageBox(message, "Meldung", buttons);


            return DBMessage.ShowDialog();
        }

        private void btnZwBon_EnabledChanged(object sender, EventArgs e)
        {
        }

        private void sbButton1_Click(object sender, EventArgs e)
        {
            // Switches back from the menu order display to the article panel and sends a C record
            // to the till.
            pnArtikel.Visible = true;
            this.pnMBDisp.Visible = false;
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
        }

        private void btnMBOk_Click(object sender, EventArgs e)
        {
            // The Tag of the first selected menu order is sent with OK. Without a selection, the
            // user is asked to choose one and nothing is sent.
            if (lstMBDisp.SelectedItems.Count > 0)
                KassePelrivexFilePCOM.WriteKasseFile("OK", lstMBDisp.SelectedItems[0].Tag.ToString(), _MKD.WS);
            else
                MessageBox.Show("Bitte wählen sie eine Menübestellung aus");
        }

        private void btnAltTab_Click(object sender, EventArgs e)
        {
            
            // In SendKeys syntax, % stands for Alt, so this sends Alt+Tab to switch to another
            // window.
            SendKeys.Send("%{TAB}");
        }

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            // Designer components are disposed only on an explicit dispose, not during
            // finalization. The base class then releases the form itself.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

    }
}
