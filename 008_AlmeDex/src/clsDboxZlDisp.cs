/*
 * Another register state, used while the open-tables dialog DboxOffeneTische is shown. CreateMask
 * builds a fresh dialog on every call and keeps a reference to the newest one. KasseSetMBOX then
 * sends message-box display to that dialog. Requests for message-box data are answered with the
 * stored data, and dialog requests are answered with a fixed "OK", both written to mkd.WS.
 */
using System;

namespace AlmeDex
{ 
    public class clsDboxZlDisp: IKassePelrivexState 
    {
        private PelrivexKasseDevice _MKD;
        private  DboxOffeneTische _frmKedisp;

        public clsDboxZlDisp(PelrivexKasseDevice MKD)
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
                // Each call replaces the stored form, so later KasseSetMBOX calls reach only the
                // most recently created dialog.
                _frmKedisp = new DboxOffeneTische(mkd);
                _frmKedisp.ShowDialog();
                // This runs only after ShowDialog has returned, which means after the user has
                // closed the dialog.
                _frmKedisp.BringToFront();
            }
            catch (Exception ex)
            {
                // Construction or display errors are logged and swallowed, so the state object
                // stays usable.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "clsDboxKedisp", ex.Message, "CreateMask"));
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
            // Before the first CreateMask the field is null, and the request does nothing.
            if (_frmKedisp != null)
                _frmKedisp.SetMessageBox();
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
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
