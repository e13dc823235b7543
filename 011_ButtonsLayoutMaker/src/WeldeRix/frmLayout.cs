/*
 * Lets the user lay out buttons for one sparte on a panel and keeps them in buttons.xml. The
 * constructor binds the article table to the grid, builds an empty layout table named after the
 * sparte, and, if buttons.xml exists, reads it into ds, swaps in the stored table of that name and
 * draws its rows as buttons. Add Button makes a button from the selected grid row, and the drag
 * handlers move buttons. In delete mode a click removes a button. Save Layout rebuilds dt from the
 * panel and writes all of ds back to the file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
 
namespace WeldeRix
{
    public partial class frmLayout : Form
    {
 
        /// <summary>
        /// Layout rows of the current sparte; when loaded from file it is the table owned by ds,
        /// otherwise a detached table built in the constructor.
        /// </summary>
        DataTable dt;
        DataSet ds;
        String aktsparte;
        /// <summary>
        /// Toggled by btnDelete_Click; read by button1_MouseDown and b_Click.
        /// </summary>
        Boolean bDelete = false;
        /// <summary>
        /// Size for buttons made by Add Button; loaded buttons take their size from the file.
        /// </summary>
        int bHeight = 70;
         int bWidth = 105;
 
        #region C'Tor
 
        public frmLayout(DataTable dtArtikel, String sparte)
        {
            InitializeComponent();
            dgArtikel.DataSource = dtArtikel;
            aktsparte = sparte;
            dt = new DataTable(aktsparte);
            dt.Columns.Add("sparte", typeof(string));
            dt.Columns.Add("index", typeof(int));
            dt.Columns.Add("locX", typeof(int));
            dt.Columns.Add("locY", typeof(int));
            dt.Columns.Add("height", typeof(int));
            dt.Columns.Add("width", typeof(int));
            dt.Columns.Add("color", typeof(int));
            dt.Columns.Add("text", typeof(string));
            dt.Columns.Add("tag", typeof(string));
 
            if (File.Exists("buttons.xml"))
            {
               if(ds == null)
               {
                   ds = new DataSet("ButtonDefinition");
               }
                ds.ReadXml("buttons.xml");
                // With no stored table for this sparte, dt stays the empty detached table and is
                // only added to ds on save.
                if (ds.Tables.Contains(aktsparte))
                    dt = ds.Tables[aktsparte];
                LoadButtonsToPanel(aktsparte);
            }
            else
            {
                ds = new DataSet("ButtonDefinition");
            }
 
        }
 
        #endregion
        #region Methods
        private void LoadButtonsToPanel(String sparte)
        {
            panel1.Controls.Clear();
            try
            {
            DataRow[] rows;
            // One Font object shared by every loaded button.
            Font f = new Font("Sans Serif",10.0F,FontStyle.Bold);
 
                // Quotes are doubled for the filter syntax, e.g. ab'c becomes 'ab''c', and a null
                // sparte matches as an empty string.
                rows = dt.Select("sparte LIKE '" + (sparte ?? "").Replace("'", "''") + "'");
     
                foreach (DataRow row in rows)
                {
                    Button b = new Button();
   
                    b.Text = row["text"].ToString();
                    b.Tag = row["tag"].ToString();
                    // A DBNull cell turns into an empty string and throws here; the catch shows
                    // the message, and buttons from earlier rows stay on the panel.
                    b.Height = int.Parse(row["height"].ToString());
                    b.Width = int.Parse(row["width"].ToString());
                    b.Location = new Point(int.Parse(row["locX"].ToString()), int.Parse(row["locY"].ToString()));
                    // Stored by ToArgb in button3_Click, so the same color, alpha included, comes
                    // back.
                    b.BackColor = Color.FromArgb(int.Parse(row["color"].ToString()));
                    b.Font = f;
       
                    b.MouseDown += new MouseEventHandler(button1_MouseDown);
                    b.Click += new EventHandler(b_Click);
                    panel1.Controls.Add(b);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }
 
        /// <summary>
        /// The button itself is the drag data, so the drop handlers move this same instance. In
        /// delete mode no drag starts, which would take the mouse-up and with it the Click.
        /// </summary>
        void button1_MouseDown(object sender, MouseEventArgs e)
        {
            if (!bDelete)
                ((Button)sender).DoDragDrop((System.Windows.Forms.Button)sender, DragDropEffects.Move);
        }
 
        private void Form1_DragOver(object sender, DragEventArgs e)
        {
 
        }
 
        private void Form1_DragDrop(object sender, DragEventArgs e)
        {
             if (e.Data.GetDataPresent(typeof(System.Windows.Forms.Button)))
                {
                    // Coordinates are taken relative to the control that raised the event, then
                    // offset by 2 pixels.
                    Point cp = ((Control)sender).PointToClient(new Point(e.X, e.Y));
                    Button b = (Button)e.Data.GetData(typeof(System.Windows.Forms.Button));
                    b.Location = new Point(cp.X + 2, cp.Y + 2);
                }
        }
 
        private void panel1_DragOver(object sender, DragEventArgs e)
        {
            // The button follows the cursor while dragging. Move is allowed only for Button data,
            // and None blocks any other drop.
            if (e.Data.GetDataPresent(typeof(System.Windows.Forms.Button)))
            {
                Point cp = ((Control)sender).PointToClient(new Point(e.X , e.Y));
                Button b = (Button)e.Data.GetData(typeof(System.Windows.Forms.Button));
                b.Location = new Point(cp.X +2 , cp.Y +2);
                e.Effect = DragDropEffects.Move;
            }
            else e.Effect = DragDropEffects.None;
         
        }
 
        private void panel1_DragDrop(object sender, DragEventArgs e)
        {
             if (e.Data.GetDataPresent(typeof(System.Windows.Forms.Button)))
                {
                    Point cp = ((Control)sender).PointToClient(new Point(e.X, e.Y));
                    Button b = (Button)e.Data.GetData(typeof(System.Windows.Forms.Button));
                    b.Location = new Point(cp.X + 2 , cp.Y + 2);
                }
        }
 
        void SavePanelButtons()
        {
 
        }
 
        private void button1_Click(object sender, EventArgs e)
        {
           
        }
 
        private void button2_Click(object sender, EventArgs e)
            {
                if(dgArtikel.SelectedRows.Count > 0)
                {
                    Button b = new Button();
   
                    // Cells are read by position: text joins columns 3 and 4, and tag is column 2,
                    // so this depends on the column order of dtArtikel. The new button starts at
                    // the panel origin.
                    b.Text = dgArtikel.SelectedRows[0].Cells[3].Value.ToString() + dgArtikel.SelectedRows[0].Cells[4].Value.ToString();
                    b.Tag = dgArtikel.SelectedRows[0].Cells[2].Value.ToString();
                    b.Height = bHeight;
                    b.Width = bWidth;
       
                    b.MouseDown += new MouseEventHandler(button1_MouseDown);
                    b.Click += new EventHandler(b_Click);
                    panel1.Controls.Add(b);
                }
               
            }
 
        void b_Click(object sender, EventArgs e)
        {
            if (bDelete)
            {
                // Once off the panel, the button is no longer saved; its handlers are detached as
                // well.
                panel1.Controls.Remove((Button)sender);
                ((System.Windows.Forms.Button)sender).Click -= new EventHandler(b_Click);
                ((System.Windows.Forms.Button)sender).MouseDown -= new MouseEventHandler(button1_MouseDown);
            }
        }
 
        private void button3_Click(object sender, EventArgs e)
        {
            int i = 0;

            // Tables.Add would throw if dt still belonged to ds, so the table is removed first,
            // then cleared and refilled.
            if (ds.Tables.Contains(aktsparte))
                ds.Tables.Remove(aktsparte);

            dt.Rows.Clear();
            foreach(Control c in panel1.Controls)
            {
                // An exact type match, so Button subclasses are skipped.
                if(c.GetType() == typeof(System.Windows.Forms.Button))
                {
                    DataRow row = dt.NewRow();
                    // Index follows the order of panel1.Controls.
                    row["index"] = i;
                    row["sparte"] = aktsparte;
                    row["locX"] = c.Location.X;
                    row["locY"] = c.Location.Y;
                    row["height"] = c.Height;
                    row["width"] = c.Width;
                    row["color"] = c.BackColor.ToArgb();
                    row["text"] = c.Text;
                    // Both creation paths set Tag to a string, so it is non-null here.
                    row["tag"] = c.Tag.ToString();
                    dt.Rows.Add(row);
                    i++;
                }
            }
 
            ds.Tables.Add(dt);

            // WriteXml writes every table in ds, so layouts of other sparten read from the file
            // are kept.
            ds.WriteXml("buttons.xml");
          
        }
 
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // Gray shows that delete mode is off, red that it is on.
            if (bDelete)
            {
               btnDelete.BackColor = Color.Gray;
               bDelete = false;
            }
            else
            {
                btnDelete.BackColor = Color.Red;
                bDelete = true;
            }
        }
 
        #endregion
    }
}
