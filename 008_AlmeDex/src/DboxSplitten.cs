using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Splitting a table (clsSplitten, "SPLITT"): list 1 is the table, as the back end sent it
    /// before (REFRESH-SPLITT1, the list clsSplitten hands on), list 2 the part split off; a row is
    /// "position|sign|quantity|article|name|price in cents|..." (KasseTischPosition). Touching a row
    /// answers "SPLITT1" or "SPLITT2" with its position; the back end then moves it with INS, UPD
    /// and DEL and sends "SPLITT" again, which lets the next touch through (SetAktivFalse). OK
    /// answers "OK", Abbrechen "C".
    /// </summary>
    public class DboxSplitten : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly ListView[] lists = new ListView[2];
        // Set while the back end works on the last touch; touches meanwhile are ignored.
        private bool aktiv = false;

        public DboxSplitten(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            DboxEingabe.InitDialog(this, "Tisch splitten " + mkd.KasseDaten.Daten2, 900, 560);
            for (int n = 0; n < 2; n++)
            {
                ListView lst = new ListView();
                lst.Name = "lstTisch" + (n + 1);
                lst.View = View.Details;
                lst.FullRowSelect = true;
                lst.MultiSelect = false;
                lst.HideSelection = false;
                lst.Font = new Font("Microsoft Sans Serif", 12F);
                lst.Bounds = new Rectangle(12 + n * 444, 12, 432, 450);
                lst.Columns.Add("Menge", 70);
                lst.Columns.Add("Artikel", 260);
                lst.Columns.Add("Preis", 80, HorizontalAlignment.Right);
                lst.Tag = n + 1;
                lst.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(lst_ItemSelectionChanged);
                lists[n] = lst;
                Controls.Add(lst);
            }
            foreach (string row in mkd.KasseDaten.KasseList)
                InsertListItem(row, 1);
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(456, 480, 210, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(678, 480, 210, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            Controls.AddRange(new Control[] { btnOK, btnCancel });
        }

        public bool IsWindowShown
        {
            get { return Visible; }
        }

        /// <summary>The back end is done with the last touch: the next one is handed on.</summary>
        public void SetAktivFalse()
        {
            aktiv = false;
            foreach (ListView lst in lists)
                lst.SelectedItems.Clear();
        }

        public void InsertListItem(string row, int list)
        {
            ListViewItem item = new ListViewItem(new string[3]);
            SetRow(item, row);
            lists[list - 1].Items.Add(item);
        }

        public void UpdateListItem(string row, int list)
        {
            ListViewItem item = Find(row, list);
            if (item != null)
                SetRow(item, row);
        }

        public void DeleteListItem(string row, int list)
        {
            ListViewItem item = Find(row, list);
            if (item != null)
                item.Remove();
        }

        private static void SetRow(ListViewItem item, string row)
        {
            KasseTischPosition pos = new KasseTischPosition(row);
            item.Tag = pos.TiPos;
            item.SubItems[0].Text = pos.FMenge;
            item.SubItems[1].Text = pos.FArbez;
            item.SubItems[2].Text = pos.FPreis;
        }

        private ListViewItem Find(string row, int list)
        {
            string tipos = clsHelpFunc.SplittStringData(row)[0].Trim();
            foreach (ListViewItem item in lists[list - 1].Items)
                if (tipos.Equals(item.Tag))
                    return item;
            return null;
        }

        private void lst_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            if (!e.IsSelected || aktiv)
                return;
            aktiv = true;
            KassePelrivexFilePCOM.WriteKasseFile("SPLITT" + ((ListView)sender).Tag, e.Item.Tag.ToString(), _MKD.WS);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", _MKD.WS);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }
    }
}
