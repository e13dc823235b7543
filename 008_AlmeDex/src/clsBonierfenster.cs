/*
 * Acts as the booking-window state of the register device. CreateMask opens the booking dialog, or
 * refreshes it if it is already shown, and starts the serial lock when the login enabled it.
 * HandleMask2 handles "REFRESH" data. HandleDaten dispatches the command in BonierBefehleEnum to
 * one of the dialog's sub-windows and clears Daten and Daten2 afterwards. All of these methods
 * work on the one dialog held in _bonFenster, so CreateMask has to run before HandleMask2 or
 * HandleDaten. CloseMask closes that dialog only while it is shown.
 */
using System;
using System.Collections.Generic;

using System.Windows.Forms;

using AlmeDex.Forms;


namespace AlmeDex
{
    public class clsBonierfenster : IKassePelrivexState
    {
        #region private Variablen
        public List<string> BonierListe;
        public bool BonierfensterAktiv = false;
        public bool NeedGetString = false;
        /// <summary>
        /// The one booking dialog, created lazily in CreateMask and set back to null after a
        /// failure while it was shown.
        /// </summary>
        private DboxBonieren _bonFenster = null;
        private string Nummerneingabe = string.Empty;
        private string NummerMenge = string.Empty;
        private string artikeltext = string.Empty;
        private PelrivexKasseDevice _MKD;
        private string showNumbers = string.Empty;
        #endregion


        #region Konstruktor
        public clsBonierfenster(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
        } 
        #endregion

        #region IKassePelrivexState Member

        public void PowerOn(PelrivexKasseDevice mkd)
        {
        }

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            WriteLog.WriteLogFile("POWER OFF", mkd.GetState());
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            // Each opening of the booking window clears the manual-login flag.
            clsVariablen.isManuelleAnmeldung = false;
            // Step marker for the catch block: 10 means the failure came while the dialog was
            // being shown, not during setup.
            int iErrorPostion = 0;

            try
            {
                // Built only when missing; a disposed instance is replaced further down, just
                // before showing.
                if (_bonFenster == null)
                    _bonFenster = new DboxBonieren(mkd);  

                // SchlossAktiviert is set by the login state for key logins; only then are the
                // lock's serial port and timer started.
                if (mkd.KasseDaten.SchlossAktiviert)
                {
                    // The port is opened only if it is closed, so repeated CreateMask calls do not
                    // open it twice.
                    if (!mkd.KasseDaten.SerialPortSchloss.IsOpen)
                        mkd.KasseDaten.SerialPortSchloss.Open();
                    mkd.KasseDaten.TmSchlossTimer.Enabled = true;
                }
                // Registers this dialog as the device's current form before it is shown.
                mkd.KasseDaten.ActualForm = _bonFenster;
                // Der Bonierungsfrm muß unter allen Umständen geschlossen werden.
                // Darum muß ein HAck eingebaut werden. Dies tu ich durch das eingen EXITKEY ein.
                mkd.KasseDaten.ExitCode = "EXITKEY";

                // If the dialog is already on screen, a new request only reloads its bookings
                // instead of opening a second modal window.
                if (_bonFenster.isWindowShown)
                {
                    _bonFenster.RefreshBonierungen();
                }
                else
                {
                    // A dialog closed earlier is disposed and cannot be shown again, so a new
                    // instance takes its place.
                    if (_bonFenster.IsDisposed)
                         _bonFenster = new DboxBonieren(mkd);  
                    iErrorPostion = 10;
                    // Modal: CreateMask does not return until the booking window closes.
                    _bonFenster.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                // Only a failure after the marker was set tears the dialog down, so the next
                // CreateMask builds a fresh one; earlier failures keep the instance.
                if (iErrorPostion == 10)
                {
                    _bonFenster.Close();                   
                    _bonFenster.Dispose();
                    _bonFenster = null;
                    WriteLog.WriteLogFile("Close CreateMaske_Exception iErrorPosition");
                }
                // Every failure is logged here; none reaches the caller.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsBonierfenster"));                
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {           
                KassePelrivexFilePCOM.WriteKasseFile(mkd.KasseDaten.MSGBoxDaten, mkd.WS);            
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
        }

        public void KasseSetMBOX(PelrivexKasseDevice mkd)
        {
            clsHelpFunc.ShowMessageBox(mkd); 

        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {
            // Only "REFRESH" is handled; the keyword is cleared so it is not handled twice.
            if (mkd.KasseDaten.Daten == "REFRESH")
            {
                mkd.KasseDaten.Daten = string.Empty;
                _bonFenster.RefreshBonierungen();
                // The dialog sets isRefreshSutisch; the flag is reset before the second refresh
                // runs, so that refresh runs once per set flag.
                if (_bonFenster.isRefreshSutisch)
                {
                    _bonFenster.isRefreshSutisch = false;
                    _bonFenster.RefreshSutisch2();
                }
            }
            
        }

        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            // Each case opens or refreshes one part of the booking dialog, then clears Daten and
            // Daten2 so the parameters of this command do not carry over to the next one. Cases
            // other than RefreshPreise and RefreshSutisch rely on CreateMask having created
            // _bonFenster first.
            switch (mkd.KasseDaten.BonierBefehleEnum)
            {
                case BonierBefehle.ChipAbbuchen:
                    _bonFenster.ChipAbbuchen();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ChipAufwerten:
                    _bonFenster.ShowDboxChipAufwerten();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.MBDisp:
                    _bonFenster.ShowMBDisp();
                    mkd.KasseDaten.Daten = String.Empty;
                    mkd.KasseDaten.Daten2 = String.Empty;
                    break;
                case BonierBefehle.ChipVerwaltung:
                    _bonFenster.ShowDboxChipVerwaltung();
                    mkd.KasseDaten.Daten = String.Empty;
                    mkd.KasseDaten.Daten2 = String.Empty;
                    break;
                case BonierBefehle.ShowRabatt:
                    _bonFenster.ShowDboxRabatt();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowPreis:
                    _bonFenster.ShowPreis();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowWaage:
                    _bonFenster.ShowWaage();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowWaageStatus:
                    // The same status window serves both commands; the flag is false here and true
                    // when the scale has been read.
                    _bonFenster.ShowDboxWaageStatus(false);
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.WaageGelesen:
                    _bonFenster.ShowDboxWaageStatus(true);
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowArtext:
                    _bonFenster.ShowArText();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.RefreshPreise:
                    // This command and RefreshSutisch may come in while no booking dialog exists,
                    // so they skip the dialog when it is null but still clear the data.
                    if (_bonFenster != null)
                        _bonFenster.RefreshPreise();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowPGM:
                    _bonFenster.ShowPgm();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowBeilagen:
                    _bonFenster.ShowDboxBeilagen();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowZaehlerstand:
                    _bonFenster.ShowDboxZaehlerstand();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowIstbestand:
                    _bonFenster.ShowDboxIstbestand();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowAnzahlung:
                    _bonFenster.ShowDboxAnzahlung();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowZadisp:
                    _bonFenster.ShowDboxZaDisp();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowProduktInfo:
                    _bonFenster.ShowDboxProduktInfo();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowRechnungTeilen:
                    _bonFenster.ShowRechnungTeilen();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowZwRe:
                    _bonFenster.ShowDboxZwRe();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowAenderung:
                    _bonFenster.ShowDboxAenderung();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowMengeSplitten:
                    _bonFenster.ShowDboxMengeSplitten();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.RefreshSutisch:
                    if (_bonFenster != null)
                        _bonFenster.RefreshSutisch();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowArDisp:
                    _bonFenster.ShowArDisp();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    break;
                case BonierBefehle.ShowLoeDatum:
                    try
                    {
                        // This window is built from the constructor's device, not from the mkd
                        // argument, and errors from it are caught and logged here, so the data is
                        // still cleared below.
                        frmShowDboxZDat ff = new frmShowDboxZDat(_MKD, true);
                        ff.ShowDialog();
                    }
                    catch (Exception ex)
                    {
                        WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleDaten", ex.Message, "clsBonierfenster"));
                    }                    
                    mkd.KasseDaten.Daten = String.Empty;
                    mkd.KasseDaten.Daten2 = String.Empty;
                    break;
                // Unknown commands leave Daten and Daten2 as they are.
                default:
                    break;
            }
        }

        public IKassePelrivexState ReturnState()
        {
            // The state keeps itself as the current state.
            return this;
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
            // Closing is skipped when no dialog exists or it is not on screen; the instance stays
            // for reuse by CreateMask.
            if (_bonFenster != null)
            {
                if (_bonFenster.isWindowShown)
                {
                    WriteLog.WriteLogFile("Close CloseMask");
                    _bonFenster.Close();
                }
            }
        }

        #endregion
    }
}
