/*
 * Handles the state whose mask is frmShowDboxRetr. CreateMask opens it modally, passing an extra
 * true argument when KasseDaten.Daten is "RETRZI", and clears Daten and Daten2 once the dialog
 * closes. Message-box requests are answered from MSGBoxDaten and dialog-box requests with "OK"
 * through the file of workstation WS. PowerOn, KasseSetMBOX, HandleMask, HandleMask2 and
 * HandleDaten do nothing, while ReturnState and CloseMask raise an exception.
 */
using System;

namespace AlmeDex
{
    public class clsRetrZi : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD;
        private string retr = string.Empty;
        public clsRetrZi(PelrivexKasseDevice mkd)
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
                if (mkd.KasseDaten.Daten == "RETRZI")
                {
                    AlmeDex.Forms.frmShowDboxRetr frmDboxRetrZ = new AlmeDex.Forms.frmShowDboxRetr(mkd, true);
                    frmDboxRetrZ.ShowDialog();
                }
                else
                {
                    AlmeDex.Forms.frmShowDboxRetr frmDboxRetr = new AlmeDex.Forms.frmShowDboxRetr(mkd);
                    frmDboxRetr.ShowDialog();
                }
                // Runs only after ShowDialog returns, so the dialog still sees the command in
                // Daten while it is open. If anything fails, the catch logs it and both fields
                // keep their values.
                mkd.KasseDaten.Daten = string.Empty;
                mkd.KasseDaten.Daten2 = string.Empty;
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsReRetrZi"));
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
            KassePelrivexFilePCOM.WriteKasseFile(mkd.KasseDaten.MSGBoxDaten, mkd.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            // Dialog-box requests always get "OK".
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
