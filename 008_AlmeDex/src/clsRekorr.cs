/*
 * Drives the state built around the DBoxRekorr and DBoxWedispR dialogs. CreateMask picks one of
 * them by KasseDaten.Daten and keeps it in a field. Later HandleDaten and HandleMask2 calls
 * forward command words and data to that stored dialog, then clear Daten and Daten2 so each
 * command is acted on once. CreateMask must therefore run first with the matching Daten value, or
 * those calls meet a null field. HandleMask opens a separate DboxTiRekorr dialog, and ReturnState
 * returns this object.
 */
using System;
using System.Windows.Forms;

namespace AlmeDex
{
    public class clsRekorr : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD;
        private DBoxRekorr _rekorr;
        private DBoxWedispR _wedispr;

        public clsRekorr(PelrivexKasseDevice mkd)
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
                if (mkd.KasseDaten.Daten == "WEDISPR")
                {
                    _wedispr = new DBoxWedispR(mkd);
                    // "OK" is written before ShowDialog because ShowDialog blocks until the dialog
                    // closes, so the answer is sent as the dialog opens, not after it closes.
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    _wedispr.ShowDialog();
                    _wedispr.BringToFront();
                }
                else
                {
                    _rekorr = new DBoxRekorr(mkd);
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    _rekorr.ShowDialog();
                    _rekorr.BringToFront();
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsRekorr"));
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
            KassePelrivexFilePCOM.WriteKasseFile(mkd.KasseDaten.MSGBoxDaten, mkd.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseSetMBOX(PelrivexKasseDevice mkd)
        {
            clsHelpFunc.ShowMessageBox(mkd);
        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {
            if (mkd.KasseDaten.Daten == "WEDISPR")
            {
                // After the list is filled Daten is empty, so the WEDISPRRETOUR check below cannot
                // also match in the same call.
                _wedispr.FillListWithData(mkd.KasseDaten);
                mkd.KasseDaten.Daten = string.Empty;
                mkd.KasseDaten.Daten2 = string.Empty;
            }
            if (mkd.KasseDaten.Daten == "WEDISPRRETOUR")
            {
                _wedispr.Retour();
                mkd.KasseDaten.Daten = string.Empty;
                mkd.KasseDaten.Daten2 = string.Empty;
            }
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            // Each known command word calls one dialog method; GAKURZ also hands over Daten2.
            if (mkd.KasseDaten.Daten == "SHOWDBOXZDAT")
            {
                _rekorr.ShowDboxZDat();
            }
            else if (mkd.KasseDaten.Daten == "SETFOCUSADRESSE")
            {
                _rekorr.SetFocusAdresse();
            }
            else if (mkd.KasseDaten.Daten == "REFRESHADRESSE")
            {
                _rekorr.RefreshDBoxAdresse();
            }
            else if (mkd.KasseDaten.Daten == "GAKURZ")
            {
                _rekorr.RefreshGaKurz(mkd.KasseDaten.Daten2);
            }
            else if (mkd.KasseDaten.Daten == "ADRESSE")
            {
                _rekorr.ShowAdresseDialog();
            }
            else if (mkd.KasseDaten.Daten == "BILDSCHIRM")
            {
                clsCrwOutPutToWindows.OutPutToWindows(mkd.WS);
            }
            else if (mkd.KasseDaten.Daten == "RETOURDAT")
            {
                _rekorr.RetourDat();
            }
            else
            {
                // Any other value counts as row data for the list. The dialog is filled, its
                // resizer is disabled when scaled, and it is shown modally only if not already
                // showing.
                _rekorr.FillListWithData(mkd.KasseDaten);
                if (_rekorr.isScaled) _rekorr.SetResizerToDisabled();
                if (!_rekorr.isShown) _rekorr.ShowDialog();
            }
            // Reached after every branch, so the command is not handled again. An exception above
            // skips this clearing and leaves Daten set.
            mkd.KasseDaten.Daten = string.Empty;
            mkd.KasseDaten.Daten2 = string.Empty;
        }
        #endregion

        #region IKassePelrivexState Members


        public IKassePelrivexState ReturnState()
        {
            return this;
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleMask(PelrivexKasseDevice mkd)
        {
            DboxTiRekorr rekorrt = new DboxTiRekorr(mkd);
            rekorrt.ShowDialog();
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
