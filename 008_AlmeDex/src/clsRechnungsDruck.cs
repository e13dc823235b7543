/*
 * Handles the state whose mask is the DboxRechnung dialog, which CreateMask shows modally.
 * HandleDaten then reacts to command words the device leaves in KasseDaten.Daten: it opens or
 * reuses a single frmShowAdresse2 window kept in a field, or opens a frmShowDboxHks dialog.
 * Message-box requests are answered from MSGBoxDaten and dialog-box requests with "OK". Errors in
 * CreateMask and HandleDaten are logged as their message only, and ReturnState, HandleMask and
 * CloseMask raise an exception.
 */
using System;
using System.Windows.Forms;
using AlmeDex.Forms;


namespace AlmeDex
{
    public class clsRechnungsDruck : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD;

        private string sBetrag = string.Empty;
        private string betrag = string.Empty;
        /// <summary>
        /// Address form shared across HandleDaten calls. It is replaced only when absent or no
        /// longer shown, so a visible window is reused rather than opened twice.
        /// </summary>
        private frmShowAdresse2 adresse2 = null;

        public clsRechnungsDruck(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
        }
        #region IKassePelrivexState Members

        public void PowerOn(PelrivexKasseDevice mkd)
        {
        }

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            WriteLog.WriteLogFile("POWER OFF", mkd.GetState());
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                DboxRechnung informationsZentrale = new DboxRechnung(mkd);
                informationsZentrale.ShowDialog();
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message);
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
        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            try
            {
                // The command checks are separate ifs, but the words differ, so at most one
                // matches per call. Daten is not cleared here.
                if (mkd.KasseDaten.Daten == "ADRESSE")
                {
                    if (adresse2 == null)adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                    else 
                        if (!adresse2.isWindowShown) 
                            adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                    // A shown window is brought forward; otherwise ShowDialog opens it modally and
                    // blocks until it closes.
                    if (adresse2.isWindowShown) 
                        adresse2.BringToFront();
                    else
                        adresse2.ShowDialog();
                }

                if (mkd.KasseDaten.Daten == "ADRESSEGADISP")
                {
                    // Both display variants only make sure a form object exists, without showing
                    // it; a later ADRESSE or SETFOCUSADRESSE displays it.
                    if (adresse2 == null)adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                    else 
                        if (!adresse2.isWindowShown) 
                            adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                }

                if (mkd.KasseDaten.Daten == "ADRESSEGADISPSA")
                {
                    if (adresse2 == null)adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                    else 
                        if (!adresse2.isWindowShown) 
                            adresse2 = new AlmeDex.Forms.frmShowAdresse2(mkd);
                }

                if (mkd.KasseDaten.Daten == "SETFOCUSADRESSE")
                {
                    // Without an earlier address command, adresse2 is still null; the resulting
                    // exception is caught and logged.
                    if (adresse2.isWindowShown)
                        adresse2.BringToFront();
                    else
                        adresse2.ShowDialog();
                }

                if (mkd.KasseDaten.Daten == "HKS")
                {
                    // Each HKS command opens a fresh dialog modally.
                    frmShowDboxHks dboxHks = new frmShowDboxHks(mkd);
                    dboxHks.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message);
            }
        }

        #endregion

        #region IKassePelrivexState Members


        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }

}
