using System;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Charges the chip on the reader (the back end's "CHIPAUFWERTEN"; Microtronic or Evis reader):
    /// it shows the chip's user and balance, takes the amount in euros and writes the new balance
    /// to the chip. OK answers "OK" with the amount in cents (9 digits) and the reader's record of
    /// the chip read back; a chip that can't be read or written answers "C" with the message, as
    /// the chip payment does. Abbrechen answers "C".
    /// </summary>
    public class frmDboxChipAufwerten : DboxEingabe
    {
        private readonly string chipleser;

        public frmDboxChipAufwerten(PelrivexKasseDevice mkd)
            : base("Chip aufwerten", mkd.WS)
        {
            chipleser = mkd.KasseDaten.Chipleser.Trim();
            lblTitel.Text = "Betrag zum Aufwerten";
            ziffernblock.AddKey(",");
            if (chipleser == "M" && clsVariablen.m_mprChipLeser != null && !clsVariablen.m_mprChipLeser.ReadVend())
                lblInfo.Text = "Chip " + clsVariablen.m_mprChipLeser.UserNbr + ": " + clsVariablen.m_mprChipLeser.StrValue;
            else if (chipleser == "E" && clsVariablen.m_ChipEvis != null && !clsVariablen.m_ChipEvis.ReadVend())
                lblInfo.Text = "Chip " + clsVariablen.m_ChipEvis.BenutzerNr + ": " + clsVariablen.m_ChipEvis.StrValue;
            else
                lblInfo.Text = "Kein Chip gelesen";
        }

        protected override void AnswerOK()
        {
            uint betrag = (uint)Math.Round(decimal.Parse(txtEingabe.Text) * 100);
            bool fehler = true;
            string chip = string.Empty;
            if (chipleser == "M" && clsVariablen.m_mprChipLeser != null && !clsVariablen.m_mprChipLeser.ReadVend())
            {
                uint neu = clsVariablen.m_mprChipLeser.UIntValue + betrag;
                fehler = clsVariablen.m_mprChipLeser.SetVend(neu) || clsVariablen.m_mprChipLeser.ReadVend() || clsVariablen.m_mprChipLeser.UIntValue != neu;
                chip = clsVariablen.m_mprChipLeser.GetUebergabeString();
            }
            else if (chipleser == "E" && clsVariablen.m_ChipEvis != null && !clsVariablen.m_ChipEvis.ReadVend())
            {
                uint neu = clsVariablen.m_ChipEvis.Value + betrag;
                fehler = clsVariablen.m_ChipEvis.SetVend(neu) || clsVariablen.m_ChipEvis.ReadVend() || clsVariablen.m_ChipEvis.Value != neu;
                chip = clsVariablen.m_ChipEvis.GetUebergabeString();
            }
            if (fehler)
                KassePelrivexFilePCOM.WriteKasseFile("C", "Der Chip konnte nicht aufgewertet werden. Vorgang wiederholen?", ws);
            else
                KassePelrivexFilePCOM.WriteKasseFile("OK", string.Format("{0:D9}", betrag) + "|" + chip, ws);
        }
    }
}
