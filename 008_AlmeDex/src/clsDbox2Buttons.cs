/*
 * A PelrivexKasseDevice state whose CreateMask shows frmShow3Buttons modally. Its request handlers
 * answer through KassePelrivexFilePCOM.WriteKasseFile, and ReturnState hands back the same
 * instance; HandleDaten, HandleMask and CloseMask throw.
 */
using System;

namespace AlmeDex
{
    public class clsDbox2Buttons : IKassePelrivexState
    {
        /// <summary>
        /// Stored by the constructor, but every method works on the OD argument it is given
        /// instead.
        /// </summary>
        private PelrivexKasseDevice _OD;

        public clsDbox2Buttons(PelrivexKasseDevice OD)
        {
            _OD = OD;
        }
        #region IKassePelrivexState Member

        public void PowerOn(PelrivexKasseDevice OD)
        {
        }

        public void PowerOff(PelrivexKasseDevice OD)
        {
            WriteLog.WriteLogFile("POWER OFF", OD.GetState());
        }

        public void CreateMask(PelrivexKasseDevice OD)
        {
            try
            {
                // ShowDialog blocks until the form closes; exceptions from building or showing it
                // are logged, not rethrown.
                frmShow3Buttons dbox = new frmShow3Buttons(OD);
                dbox.ShowDialog();
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, this.GetType().Name));
            }            
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice OD)
        {
            // An MBOX request is answered with the stored MSGBoxDaten, while a DBOX request gets a
            // fixed "OK".
            KassePelrivexFilePCOM.WriteKasseFile(OD.KasseDaten.MSGBoxDaten, OD.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice OD)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", OD.WS);
        }

        public void KasseSetMBOX(PelrivexKasseDevice OD)
        {
            clsHelpFunc.ShowMessageBox(OD);
        }

        public void HandleMask2(PelrivexKasseDevice OD)
        {
        }

        public void HandleDaten(PelrivexKasseDevice OD)
        {
            // Throws whenever it is called while this state is active.
            throw new Exception("The method or operation is not implemented.");
        }

        public IKassePelrivexState ReturnState()
        {
            return this;
        }

        public void HandleMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
