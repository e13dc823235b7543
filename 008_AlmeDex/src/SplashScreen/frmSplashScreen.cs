/*
 * Shows a splash form with a picture, a status label and a marquee progress bar, and lets other
 * threads update and close it. The static SplashScreen class holds at most one form. Its
 * ShowSplashScreen runs the form's message loop via Application.Run and so blocks the calling
 * thread until the form closes. The form's public methods check InvokeRequired and re-post
 * themselves with BeginInvoke onto that thread. CloseSplashScreenFlag ties Show, Close and
 * FormClosing together: the form refuses to close until the flag is set.
 */
using System;
using System.Windows.Forms;

namespace AlmeDex.SplashScreen
{
    public static class SplashScreen
    {

        /// <summary>
        /// The single shared form. Null means no splash exists; any status update is then ignored,
        /// and ShowSplashScreen may create a new form.
        /// </summary>
        static SplashScreenForm sf = null;

         
        public static void ShowSplashScreen()
        {
            if (sf == null)
            {
                sf = new SplashScreenForm();
                sf.ShowSplashScreen();
            }
        }

        /// <summary>
        /// Schliesst den Splashscreen
        /// </summary>
        public static void CloseSplashScreen()
        {
            // Clearing sf after the close request lets a later ShowSplashScreen build a new form.
            if (sf != null)
            {
                sf.CloseSplashScreen();
                sf = null;
            }
        }

        public static void UdpateStatusText(string Text)
        {
            if (sf != null)
                sf.UdpateStatusText(Text);
        }

        public static void UdpateStatusTextWithStatus(string Text, TypeOfMessage tom)
        {
            if (sf != null)
                sf.UdpateStatusTextWithStatus(Text, tom);
        }
    }

    // Klasse, die den Splashscreen definiert...
    public class SplashScreenForm : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.ProgressBar progressBar1;
        /// <summary>
        /// Set once closing is requested. FormClosing cancels every close while it is false, and
        /// ShowSplashScreen checks it to catch a close requested before the form was shown.
        /// </summary>
        bool CloseSplashScreenFlag = false;
        private System.ComponentModel.IContainer components = null;

        #region constructor
        public SplashScreenForm()
        {
            try
            {
                InitializeComponent();

                // Making the label a child of the picture box lets the Transparent back color show
                // the image behind the text.
                this.label1.Parent = this.pictureBox1;
                label1.BackColor = System.Drawing.Color.Transparent;
                label1.ForeColor = System.Drawing.Color.Green;
                this.pictureBox1.Image = clsVariablen.KasseBitmap;
                this.StartPosition = FormStartPosition.CenterScreen;
                this.progressBar1.Show();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Konstruktor SplashScreen: " + ex.Message);
            }
        }
        # endregion

        #region "Threadsicher"
        delegate void SplashShowCloseDelegate();
        public void ShowSplashScreen()
        {
            try
            {
                if (this.InvokeRequired)
                {
                    this.BeginInvoke(new SplashShowCloseDelegate(ShowSplashScreen));
                }
                else
                {
                    // Show creates the window handle. If a close was already requested, the queued
                    // CloseSplashScreen runs as soon as Application.Run starts pumping messages.
                    Show();
                    if (this.CloseSplashScreenFlag)
                        this.BeginInvoke(new SplashShowCloseDelegate(CloseSplashScreen));
                    Application.Run(this);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("ShowSplashScreen: " + ex.Message);
            }
        }
        delegate void StringParameterDelegate(string Text);
        public void CloseSplashScreen()
        {
            try
            {
                this.CloseSplashScreenFlag = true;
                // Orders the flag write before the checks that follow, so the form's thread can
                // observe it.
                System.Threading.Thread.MemoryBarrier();
                // Before the handle exists, InvokeRequired is false. Then only the flag is set and
                // Close is skipped; ShowSplashScreen later sees the flag and queues the close.
                if (this.InvokeRequired)
                {
                    this.BeginInvoke(new SplashShowCloseDelegate(CloseSplashScreen));
                }
                else
                {
                    // Set again on the form's own thread right before Close, so FormClosing lets
                    // this close through.
                    this.CloseSplashScreenFlag = true;
                    if (this.IsHandleCreated)
                        Close();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("CloseSplashScreen: " + ex.Message);
            }
        }

        delegate void StringParameterWithStatusDelegate(string Text, TypeOfMessage tom);
        public void UdpateStatusText(string Text)
        {
            try
            {
                if (this.InvokeRequired)
                {

                    this.BeginInvoke(new StringParameterDelegate(UdpateStatusText), new object[] { Text });
                }
                else
                {
                    // A plain update resets the color to green, undoing an earlier error or
                    // warning color.
                    label1.ForeColor = System.Drawing.Color.Green;
                    this.label1.Text = Text;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("UPdateSplashScreen: " + ex.Message);
            }
        }

        public void UdpateStatusTextWithStatus(string Text, TypeOfMessage tom)
        {
            try
            {
                if (this.InvokeRequired)
                {
                    this.BeginInvoke(new StringParameterWithStatusDelegate(UdpateStatusTextWithStatus), new object[] { Text, tom });
                }
                else
                {
                    // Error turns the text red, Warning yellow and Success green; any other value
                    // keeps the current color.
                    switch (tom)
                    {
                        case TypeOfMessage.Error:
                            label1.ForeColor = System.Drawing.Color.Red;
                            break;
                        case TypeOfMessage.Warning:
                            label1.ForeColor = System.Drawing.Color.Yellow;
                            break;
                        case TypeOfMessage.Success:
                            label1.ForeColor = System.Drawing.Color.Green;
                            break;

                    }
                    this.label1.Text = Text;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("UpdateStatusSplashScreen: " + ex.Message);
            }
        }

        private void SplashForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Only closes started after CloseSplashScreenFlag is set go through; all others
                // are cancelled.
                if (!this.CloseSplashScreenFlag)
                    e.Cancel = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("SplashScreen_FormClosing: " + ex.Message);
            }

        }
        #endregion        

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: the picture fills the top 334 pixels, the marquee bar the bottom 23,
        /// and the FormClosing handler is wired here.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(43, 271);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(57, 20);
            this.label1.TabIndex = 0;
            this.label1.Text = "label1";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Top;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(530, 334);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 1;
            this.pictureBox1.TabStop = false;
            // 
            // progressBar1
            // 
            this.progressBar1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.progressBar1.Location = new System.Drawing.Point(0, 338);
            this.progressBar1.MarqueeAnimationSpeed = 50;
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(530, 23);
            this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBar1.TabIndex = 2;
            // 
            // SplashScreenForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(530, 361);
            this.ControlBox = false;
            this.Controls.Add(this.progressBar1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.pictureBox1);
            this.Name = "SplashScreenForm";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SplashForm_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
