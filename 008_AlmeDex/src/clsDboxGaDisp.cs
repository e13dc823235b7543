/*
 * One state of the register device, used while the DboxGaDisp dialog is active. Its handlers
 * receive the device and do one of three things: show that dialog, write a reply for the register
 * to mkd.WS through KassePelrivexFilePCOM, or pass message-box display to clsHelpFunc. The dialog
 * is built once per state object and shown again on each later CreateMask call.
 */
using System;

namespace AlmeDex    
{
    public class clsDboxGaDisp : IKassePelrivexState 
    {
        private PelrivexKasseDevice _MKD;
        private DboxGaDisp _frmGadisp;

        public clsDboxGaDisp(PelrivexKasseDevice MKD)
        {
            _MKD = MKD;
        }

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
                // The form is built only on the first call, using that call's device. Later calls
                // show the same instance again, so it keeps the device it was first built with.
                if (_frmGadisp == null) _frmGadisp = new DboxGaDisp(mkd);
                // ShowDialog is modal, so this call blocks until the user closes the form.
                _frmGadisp.ShowDialog();
            }
            catch (Exception ex)
            {
                // Any exception from building or showing the form is logged rather than rethrown,
                // so the caller carries on.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "clsDboxGadisp", ex.Message, "CreateMask"));
            }
        }
        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
            // A message-box request is answered with the stored message-box data, not a fixed
            // code.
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
        }
        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            
        }
        public IKassePelrivexState ReturnState()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        public void HandleMask(PelrivexKasseDevice mkd)
        {
            
        }
        #region IKassePelrivexState Members


        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
