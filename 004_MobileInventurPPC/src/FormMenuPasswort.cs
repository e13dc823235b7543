/*
 * Lets the user change a numeric password kept in a file. On load, the first line of the file is
 * shown in the text box. The on-screen digit buttons edit that text. OK writes the text back to
 * the file and updates the shared Master fields.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace MobileInventurPPC{
    public partial class FormMenuPasswort : Form{

    private static string filePasswort = Master.filePasswort;
        public FormMenuPasswort(){
            InitializeComponent();
        }

        private void button3_Click(object sender,EventArgs e){
            
        }

        void FormMenuPasswort_Load(object sender, EventArgs e){
            StreamReader sr = new StreamReader(filePasswort);
            textBoxPW.Text = sr.ReadLine();
            sr.Close();
        }

        private void textBox_Enter(object sender, System.EventArgs e){
            // The keypad writes into whichever text box last received focus.
            tBox = (TextBox)sender;
        }

        private void btnZiffer_Click_1(object sender, System.EventArgs e){
            Button btn = null;
            btn = (Button)sender;
            // "C" empties the box. Other buttons append only while it holds fewer than four
            // characters, so "123" becomes "1234" but "1234" stays unchanged.
            if (btn.Text == "C"){
                tBox.Text = string.Empty;
                tBox.Focus();
            }else{
                if (!(tBox.Text.Length >= 4)){
                    tBox.Focus();
                    tBox.Text = tBox.Text + btn.Text;
                }
            }
        }

        private void btnPW_OK_Click(object sender, System.EventArgs e){
            // Empty input keeps the form open instead of saving.
            if (textBoxPW.Text == null || textBoxPW.Text == ""){
                textBoxPW.Focus();
                return;
            }

            string neues = textBoxPW.Text;

            StreamWriter sr = new StreamWriter(filePasswort);
            sr.Write(neues);
            sr.Close();

            Master.passwort = neues;
            Master.passwort_eingabe = neues;
            this.Close();
        }

        private void FormMenuPasswort_Load_1(object sender, EventArgs e){

        }

        private void btnPW_Abbrechen_Click(object sender, EventArgs e){
            this.Close();
        }

        private void textBox_KeyPress(object sender, KeyPressEventArgs e){
            // Marking every key press handled blocks keyboard typing.
            e.Handled = true;
        }
    }
}
