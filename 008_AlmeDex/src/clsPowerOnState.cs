/*
 * Represents the switched-on device state. ReturnState hands back this same object. Message-box
 * requests are answered from KasseDaten.MSGBoxDaten and dialog-box requests with "OK", both
 * written to the file of workstation WS, and KasseSetMBOX shows the message box. PowerOn,
 * HandleMask and HandleMask2 do nothing, while CreateMask, HandleDaten and CloseMask raise an
 * exception.
 */
using System;
using System.Windows.Forms;

namespace AlmeDex
{
    public class clsPowerOnState : IKassePelrivexState
    {
        private PelrivexKasseDevice _OD;        

        public clsPowerOnState(PelrivexKasseDevice OD)
        {
            _OD = OD;
        }
        #region IKassePelrivexState Members

        public void PowerOn(PelrivexKasseDevice OD)
        {            
        }

        public void PowerOff(PelrivexKasseDevice OD)
        {
            WriteLog.WriteLogFile("POWER OFF", OD.GetState());
        }

        public IKassePelrivexState ReturnState()
        {
            // Returns this instance rather than a new one, so repeated calls yield the same state
            // object.
            return this;
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice OD)
        {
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

        #endregion

        #region IKassePelrivexState Members


        public void CreateMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleMask(PelrivexKasseDevice OD)
        {
        }

        #endregion

        #region IKassePelrivexState Members


        public void CloseMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
