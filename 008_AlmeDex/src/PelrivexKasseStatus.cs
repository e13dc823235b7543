/*
 * Four implementations of IKassePelrivexState, each storing the PelrivexKasseDevice it was built
 * with, while every method also takes the device as a parameter. CreateMask opens or reuses the
 * state's dialog. HandleDaten dispatches on the command in KasseDaten.Daten, with its argument in
 * Daten2. In all four classes the two request methods answer through
 * KassePelrivexFilePCOM.WriteKasseFile to mkd.WS, sending either MSGBoxDaten or the literal "OK".
 * Methods a state does not support either do nothing or throw Exception, so callers must invoke
 * only the methods a state handles. clsSplitten's HandleMask copies the list that its CreateMask
 * later puts back, so it has to run first, or KasseList is set to null.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO.Ports;
using System.Timers;

namespace AlmeDex
{
    /// <summary>
    /// Shows one DboxZimmer that is built on the first CreateMask and shown modally on every call;
    /// ReturnState returns this same instance.
    /// </summary>
    public class clsZimmerList : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD = null;
        private DboxZimmer _dboxZimmer = null;

        public clsZimmerList(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
        }
        public void PowerOn(PelrivexKasseDevice mkd)
        {}
        public void PowerOff(PelrivexKasseDevice mkd)
        {}
        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                // The form is created from the device passed to this call, not from _MKD. Later
                // calls reuse it, so a different device argument has no effect on the form.
                if (_dboxZimmer == null) _dboxZimmer = new DboxZimmer(mkd);
                _dboxZimmer.ShowDialog();
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsZimmerList"));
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
        {}
        public void HandleMask2(PelrivexKasseDevice mkd)
        {}
        public IKassePelrivexState ReturnState()
        {
            return this;
        }
        public void HandleDaten(PelrivexKasseDevice mkd)
        {}
        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
    public class clsDboxFunktionen : IKassePelrivexState
    {
        private PelrivexKasseDevice _mkd = null;
        private DboxFunktionen _frmFunkt = null;

        public clsDboxFunktionen(PelrivexKasseDevice mkd)
        {
            _mkd = mkd;
        }
        private void CreateFunktionenMaske(PelrivexKasseDevice mkd)
        {
            try
            {
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateFunktionenMaske", ex.Message, "clsDBoxFunktionen"));
            }
        }
        public void PowerOn(PelrivexKasseDevice mkd)
        { }
        public void PowerOff(PelrivexKasseDevice mkd)
        {
            WriteLog.WriteLogFile("POWER OFF", mkd.GetState());
        }
        /// <summary>
        /// Opens a new modal DboxFunktionen when none exists or the previous one reports IsClosed.
        /// Otherwise, if the open form has IsBonst set, it only clears the Bonstatus by passing an
        /// empty string.
        /// </summary>
        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                if (_frmFunkt == null)
                {
                    _frmFunkt = new DboxFunktionen(mkd);
                    _frmFunkt.ShowDialog();
                }
                else
                {
                    if (_frmFunkt.IsClosed)
                    {
                        _frmFunkt = new DboxFunktionen(mkd);
                        _frmFunkt.ShowDialog();
                    }
                    else
                    {
                        if (_frmFunkt.IsBonst)
                        {
                            _frmFunkt.SetBonstatus(string.Empty);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsDboxFunktionen"));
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
            clsHelpFunc.ShowMessageBox(mkd);
        }
        public void HandleMask2(PelrivexKasseDevice mkd)
        {
        }
        /// <summary>
        /// Checks Daten against three commands in turn. BONSTATUS passes Daten2 to the form, ZLDISP
        /// hands it KasseList, and SHOWMESSAGE opens a modal DboxMessageSenden. The first two need
        /// _frmFunkt, which only CreateMask sets.
        /// </summary>
        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            if (mkd.KasseDaten.Daten == "BONSTATUS")
            {
                _frmFunkt.SetBonstatus(mkd.KasseDaten.Daten2);
            }
            if (mkd.KasseDaten.Daten == "ZLDISP")
            {
                _frmFunkt.FillZldipsWithData(mkd.KasseDaten.KasseList);
            }
            if (mkd.KasseDaten.Daten == "SHOWMESSAGE")
            {
                DboxMessageSenden frmMessageSenden = new DboxMessageSenden(mkd);
                frmMessageSenden.ShowDialog();
            }
        }
        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
    public class clsSplitten : IKassePelrivexState
    {
        private PelrivexKasseDevice _MKD = null;
        private DboxSplitten _splitt = null;
        /// <summary>
        /// A copy of KasseList taken in HandleMask and restored by CreateMask.
        /// </summary>
        private List<string> splist = null;

        public clsSplitten(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
        }
        #region IKassePelrivexState Members

        public void PowerOn(PelrivexKasseDevice mkd)
        {}

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                // Puts the saved copy back before the dialog below is built, so the device it
                // receives holds the list as it was when HandleMask ran.
                mkd.KasseDaten.KasseList = splist;
                // A new DboxSplitten replaces the old one only when none exists or the old one
                // reports IsWindowShown as false; a window that is shown is kept.
                if (_splitt != null)
                {
                    if (!_splitt.IsWindowShown)
                        _splitt = new DboxSplitten(mkd);
                }
                else _splitt = new DboxSplitten(mkd);
                // A window that is already shown gets SetAktivFalse and is brought to front
                // instead of being shown again.
                if (_splitt.IsWindowShown)
                {
                    _splitt.SetAktivFalse();
                    _splitt.BringToFront();
                }
                else _splitt.ShowDialog();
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
        {}

        public void HandleMask2(PelrivexKasseDevice mkd)
        {}

        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            // DEL, INS and UPD with suffix 1 or 2 edit one of two lists in _splitt, passing Daten2
            // and the list number. SHOW-TISCH opens a modal DboxTischUmbuchen. Every path,
            // including unknown commands, clears Daten and Daten2 afterwards, so a later call
            // finds no leftover command.
            switch (mkd.KasseDaten.Daten)
            {
                case "DEL1":
                    _splitt.DeleteListItem(mkd.KasseDaten.Daten2, 1);
                    break;
                case "DEL2":
                    _splitt.DeleteListItem(mkd.KasseDaten.Daten2, 2);
                    break;
                case "INS1":
                    _splitt.InsertListItem(mkd.KasseDaten.Daten2, 1);
                    break;
                case "INS2":
                    _splitt.InsertListItem(mkd.KasseDaten.Daten2, 2);
                    break;
                case "UPD1":
                    _splitt.UpdateListItem(mkd.KasseDaten.Daten2, 1);
                    break;
                case "UPD2":
                    _splitt.UpdateListItem(mkd.KasseDaten.Daten2, 2);
                    break;
                case "SHOW-TISCH":
                    DboxTischUmbuchen fm = new DboxTischUmbuchen(mkd);
                    fm.ShowDialog();
                    mkd.KasseDaten.Daten = string.Empty;
                    mkd.KasseDaten.Daten2 = string.Empty;
                    return;
            }
            mkd.KasseDaten.Daten = string.Empty;
            mkd.KasseDaten.Daten2 = string.Empty;
        }

        public IKassePelrivexState ReturnState()
        {
            return this;
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
            // Copies the list into a new List, so later changes to KasseList's contents leave the
            // saved copy unchanged. A null KasseList makes the List constructor throw.
            splist = new List<string>(mkd.KasseDaten.KasseList);
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
    /// <summary>
    /// Only PowerOff, which logs POWER OFF with the device state, and the two request methods have
    /// an effect; the other methods do nothing or throw.
    /// </summary>
    public class clsDboxBeilagen : IKassePelrivexState
    {
        private PelrivexKasseDevice _OD = null;

        public clsDboxBeilagen(PelrivexKasseDevice OD)
        {
            _OD = OD;
        }
        #region IKassePelrivexState Members

        public void PowerOn(PelrivexKasseDevice OD)
        {}

        public void PowerOff(PelrivexKasseDevice OD)
        {
            WriteLog.WriteLogFile("POWER OFF", OD.GetState());
        }

        public void CreateMask(PelrivexKasseDevice OD)
        {
            try
            {}
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsDboxBeilagen"));
            }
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
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleMask2(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleDaten(PelrivexKasseDevice OD)
        {
            try
            { }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleDaten", ex.Message, "clsDboxBeilagen"));
            }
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
