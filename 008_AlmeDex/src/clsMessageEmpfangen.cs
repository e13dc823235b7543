/*
 * Handles the state entered for a received message. The device supplies its collected text lines
 * in KasseDaten.KasseList; CreateMask packs them into a PelrivexKasseMessageBox on
 * KasseDaten.Messageboxdaten and asks clsHelpFunc to show it. Later message-box requests are
 * answered from KasseDaten.MSGBoxDaten and written to the file of workstation WS.
 */
using System;
using System.Windows.Forms;

namespace AlmeDex
{
    /// <summary>
    /// State of a received message: CreateMask shows its lines in the message box. Message-box
    /// requests are answered with the stored data, KasseSetMBOX and HandleMask2 do nothing, and most
    /// other members throw.
    /// </summary>
    public class clsMessageEmpfangen : IKassePelrivexState
    {
        /// <summary>
        /// Device captured at construction; it serves only as the sender of the CreateMask log
        /// event.
        /// </summary>
        private PelrivexKasseDevice _OD;
        public clsMessageEmpfangen(PelrivexKasseDevice OD)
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

        public void CreateMask(PelrivexKasseDevice OD)
        {
            // Lines are joined with Environment.NewLine, so a list holding "A" and "B" shows as
            // two lines, and an empty list gives an empty text. Any failure, including a null
            // list, is logged instead of thrown.
            try
            {
                // The received message lines, shown in the message box; its OK answers "OK".
                OD.KasseDaten.Messageboxdaten = new PelrivexKasseMessageBox("Nachricht", string.Join(Environment.NewLine, OD.KasseDaten.KasseList.ToArray()), MessageBoxButtons.OK, MessageBoxIcon.Information, 0);
                clsHelpFunc.ShowMessageBox(OD);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(_OD, new LogFileArgs(ex, "CreateMask", ex.Message, "clsMessageEmpfangen"));
            }
        }
        public void KasseAnforderungMBOX(PelrivexKasseDevice OD)
        {
            // Writes the stored MSGBoxDaten back for this workstation.
            KassePelrivexFilePCOM.WriteKasseFile(OD.KasseDaten.MSGBoxDaten, OD.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseSetMBOX(PelrivexKasseDevice OD)
        {            
        }

        public void HandleMask2(PelrivexKasseDevice OD)
        {
        }

        #endregion


        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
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
