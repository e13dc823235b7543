using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// Base of the search lists (articles, chips): the rows of a table, narrowed by the text typed
    /// in the search box (the start of the number or a part of the name), OK for the row chosen and
    /// Abbrechen, which answers "C".
    /// </summary>
    public abstract class DboxSuche : Form
    {
        protected readonly PelrivexKasseDevice _MKD;
        protected readonly TextBox txtSuche = new TextBox();
        protected readonly ListView liste;
        private readonly string nummer, name;

        protected DboxSuche(PelrivexKasseDevice mkd, string caption, string listName, string nummer, string name, params string[] columns)
        {
            _MKD = mkd;
            this.nummer = nummer;
            this.name = name;
            DboxEingabe.InitDialog(this, caption, 600, 560);
            txtSuche.Name = "txtSuche";
            txtSuche.Font = DboxEingabe.TouchFont;
            txtSuche.Bounds = new Rectangle(12, 12, 576, 32);
            txtSuche.TextChanged += (o, e) => Anzeigen();
            liste = DboxEingabe.TouchList(listName, new Rectangle(12, 56, 576, 420), columns);
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(12, 484, 282, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(306, 484, 282, 66));
            btnCancel.Click += (o, e) => { KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS); Close(); };
            Controls.AddRange(new Control[] { txtSuche, liste, btnOK, btnCancel });
        }

        protected abstract DataTable Tabelle { get; }

        protected abstract ListViewItem Zeile(DataRow r);

        /// <summary>The answer to OK for the row chosen.</summary>
        protected abstract void AnswerOK(ListViewItem zeile);

        protected void Anzeigen()
        {
            liste.Items.Clear();
            if (Tabelle == null)
                return;
            string suche = txtSuche.Text.Trim().ToUpper();
            foreach (DataRow r in Tabelle.Rows)
                if (r[nummer].ToString().StartsWith(suche) || r[name].ToString().ToUpper().Contains(suche))
                    liste.Items.Add(Zeile(r));
            if (liste.Items.Count > 0)
                liste.Items[0].Selected = true;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (liste.SelectedItems.Count == 0)
                return;
            AnswerOK(liste.SelectedItems[0]);
            Close();
        }
    }
}
