/*
 * A register state that has no mask of its own and exists to show a message box. It turns the
 * user's choice into a short reply code for the register. The lock flag and lock port are read
 * from the device given to the constructor. The box contents and the reply target come from the
 * device passed to each call.
 */
using System.Windows.Forms;

namespace AlmeDex
{
    public class clsShowMessageBox : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD;
        private string retr = string.Empty;

        public clsShowMessageBox(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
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
            // While the lock is enabled, its serial port is closed and its timer stopped before
            // the modal box opens. The box blocks this thread until the user answers.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                _MKD.KasseDaten.SerialPortSchloss.Close();
                _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
            }
            // Each answer maps to a code: OK and Ignore send "OK", Cancel and Abort send "C", No
            // and None send "N", Retry sends "R", and Yes sends "Y". For example, pressing Retry
            // writes "R" to mkd.WS.
            switch (mkd.KasseDaten.Messageboxdaten.ShowMessageBox())
            {
                case DialogResult.OK:
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    break;
                case DialogResult.Cancel:
                    KassePelrivexFilePCOM.WriteKasseFile("C", mkd.WS);
                    break;
                case DialogResult.Abort:
                    KassePelrivexFilePCOM.WriteKasseFile("C", mkd.WS);
                    break;
                case DialogResult.Ignore:
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    break;
                case DialogResult.No:
                    KassePelrivexFilePCOM.WriteKasseFile("N", mkd.WS);
                    break;
                case DialogResult.None:
                    KassePelrivexFilePCOM.WriteKasseFile("N", mkd.WS);
                    break;
                case DialogResult.Retry:
                    KassePelrivexFilePCOM.WriteKasseFile("R", mkd.WS);
                    break;
                case DialogResult.Yes:
                    KassePelrivexFilePCOM.WriteKasseFile("Y", mkd.WS);
                    break;                
                // Any other value writes nothing, so the register gets no reply for it.
                default:
                    break;
            }
            // The port is reopened and the timer restarted only if the port is still closed. If
            // the port is already open at this point, the timer stays disabled.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (!_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Open();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = true;
                }
            }
        }
        public void HandleMask2(PelrivexKasseDevice mkd)
        {

        }
        public void HandleDaten(PelrivexKasseDevice mkd)
        {

        }
        public IKassePelrivexState ReturnState()
        {
            throw new System.Exception("The methmkd or operation is not implemented.");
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
