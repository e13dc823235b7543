/*
 * Acts as one state of a PelrivexKasseDevice, which hands each request to the matching
 * IKassePelrivexState method. CreateMask opens the DboxInterneKonten dialog modally. Message-box
 * and dialog-box requests are answered through KassePelrivexFilePCOM into the file of the device's
 * workstation WS. PowerOff only logs, PowerOn and HandleDaten do nothing, and HandleMask,
 * HandleMask2, ReturnState and CloseMask raise an exception.
 */
using System;
using AlmeDex.Forms;

namespace AlmeDex
{
    public class clsInterneKonten: IKassePelrivexState
    {
        /// <summary>
        /// Device captured at construction; CreateMask passes this one to the dialog, not its own
        /// argument.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        public clsInterneKonten(PelrivexKasseDevice MKD)
        {
            _MKD = MKD;
        }

        #region IKassePelrivexState Members

        public void PowerOn(PelrivexKasseDevice MKD)
        {
        }

        public void PowerOff(PelrivexKasseDevice MKD)
        {
            WriteLog.WriteLogFile("POWER OFF", MKD.GetState());
        }

        public void CreateMask(PelrivexKasseDevice MKD)
        {
            try
            {
                DboxInterneKonten dboxInterKonten = new DboxInterneKonten(_MKD);
                // ShowDialog blocks until the dialog closes. An exception from it or from the
                // dialog's constructor is logged with the method and class names instead of
                // reaching the device.
                dboxInterKonten.ShowDialog();
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsInterneKonten"));
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice MKD)
        {
            // Answers a message-box request with the stored MSGBoxDaten.
            KassePelrivexFilePCOM.WriteKasseFile(MKD.KasseDaten.MSGBoxDaten, MKD.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice MKD)
        {
            // A dialog-box request is always answered with the fixed text "OK".
            KassePelrivexFilePCOM.WriteKasseFile("OK", MKD.WS);
        }

        public void KasseSetMBOX(PelrivexKasseDevice MKD)
        {
            clsHelpFunc.ShowMessageBox(MKD);
        }

        public void HandleMask2(PelrivexKasseDevice MKD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice MKD)
        {
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleMask(PelrivexKasseDevice MKD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void CloseMask(PelrivexKasseDevice MKD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
