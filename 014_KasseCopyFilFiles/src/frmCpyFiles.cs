/*
 * Runs as a hidden tray form that, every five seconds, moves data files between a local folder and
 * a network share, using small marker files to signal that a batch is complete. The branch
 * constructor sets the transfer direction from the branch number and the ini values. Load then
 * maps the drive and writes a marker on the remote path, and each timer tick runs the branch or
 * head office transfer sequence. A transfer copies the data files, compares source and destination
 * lengths, deletes the source when they match, and moves the marker after its data. The four path
 * fields are shared by every transfer method and are briefly swapped while a batch is parked in,
 * or drained from, a numbered subfolder.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;



namespace KasseCopyFilFiles
{
    public partial class frmCpyFiles : Form
    {

        #region Members

        /// <summary>
        /// Target folder for the chkx and chku transfers: RemotePath for a branch, LocalPath for
        /// head office. CopyFilesInNewDirectory points it at a numbered subfolder for the length of
        /// one call.
        /// </summary>
        private string sDestPath;
        /// <summary>
        /// Folder those transfers read from. It is the opposite of sDestPath and is also
        /// temporarily replaced by CopyFilesInNewDirectory.
        /// </summary>
        private string sSourcePath;
        /// <summary>
        /// Target of the arex, liex and gaex transfers, which run in the reverse direction to
        /// sDestPath.
        /// </summary>
        private string sDestPathStamm;
        private string sSourcePathStamm;
        /// <summary>
        /// Share, drive and credentials passed to net.exe by MapDrive. drivetomap is also the name
        /// that CheckMapDrive looks for.
        /// </summary>
        private string sharename;
        private string drivetomap;
        private string user;
        private string password;
        /// <summary>
        /// Branch number taken from the constructor. 0 selects every head office path in the
        /// transfer and marker methods.
        /// </summary>
        private int iFil = 0;
        /// <summary>
        /// Remembers that the drive was already listed, so CheckMapDrive writes its "is ready" log
        /// line once per appearance instead of on every tick.
        /// </summary>
        private bool driveIsReady = false;
        /// <summary>
        /// Set only in Load and read only there.
        /// </summary>
        private bool bDriveIsMapped = false;
        /// <summary>
        /// Only the time of day is compared in the tick handler. The date part plays no role.
        /// </summary>
        private System.DateTime ProgEndeZeit;
        private bool ProgEndeAktiv;


        #endregion




        #region Constructor
        /// <summary>
        /// Builds the controls only. The path, share and branch fields stay at their defaults until
        /// the branch constructor fills them.
        /// </summary>
        public frmCpyFiles()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// A branch number above 0 sends its data to the remote path and pulls the Stamm data
        /// (article, supplier, guest) from it. At 0 (head office) both directions are reversed.
        /// After an ini error the process ends at once, before the remaining ini values are read.
        /// </summary>
        public frmCpyFiles(int iFiliale)
            : this()
        {
            ReadIniFile iniFile = new ReadIniFile();

            if (iniFile.Fehler == true)
            {
                MessageBox.Show("Ein Fehler ist aufgetreten! Hotline kontaktieren! Programm wird beendet", "Error");
                Environment.Exit(1);
            }

            if (iFiliale > 0)
            {
                sDestPath = iniFile.RemotePath;
                sSourcePath = iniFile.LocalPath;
                sDestPathStamm = iniFile.LocalPath;
                sSourcePathStamm = iniFile.RemotePath;
                iFil = iFiliale;
                // The title text also becomes the first list view entry, added at the end of this
                // constructor.
                this.Text = "Filiale " + iFiliale;
            }
            else
            {
                sDestPath = iniFile.LocalPath;
                sSourcePath = iniFile.RemotePath;
                sDestPathStamm = iniFile.RemotePath;
                sSourcePathStamm = iniFile.LocalPath;
                iFil = 0;
                this.Text = "Zentrale";
            }

            sharename = iniFile.ShareName;
            drivetomap = iniFile.DriveName;
            user = iniFile.User;
            password = iniFile.PassWord;
            // When the ini switches the end time off, ProgEndeAktiv stays false and the tick
            // handler never looks at ProgEndeZeit.
            if (iniFile.ProgEndeAktiv == true)
            {
                ProgEndeAktiv = iniFile.ProgEndeAktiv;
                ProgEndeZeit = iniFile.ProgEndeZeit;
            }

            // The list view starts with the branch or head office title, and every copy adds a
            // line below it.
            this.lvFile.Items.Add(new ListViewItem(this.Text));
        }

        #endregion




        #region Eventhandler
        private void frmCpyFiles_Load(object sender, EventArgs e)
        {
            // Every transfer runs from this Windows Forms timer on the UI thread. A slow tick
            // delays the next one, and ticks never overlap.
            this.timerFile.Interval = 5000;
            this.timerFile.Enabled = true;
            // The form starts hidden and minimized. The Shown and SizeChanged handlers hide it
            // again, and only the tray menu brings it back.
            this.Visible = false;
            this.Hide();
            
            WindowState = FormWindowState.Minimized;
            // The icon is loaded from kassa.ico relative to the current working directory, not the
            // executable's folder.
            notifyIcon1.Icon = new Icon("kassa.ico");

            // If the drive is not found, MapDrive runs and the drive is checked again. Its result,
            // not MapDrive's return value, decides whether the drive counts as mapped.
            if (this.CheckMapDrive() == false)
            {
                if (this.bDriveIsMapped == false)
                {
                     
                    this.MapDrive();
                    this.bDriveIsMapped = this.CheckMapDrive();
                    if (bDriveIsMapped == true)
                        this.lvFile.Items.Add(new ListViewItem("Laufwerk wurde erstellt"));
                    else
                        this.lvFile.Items.Add(new ListViewItem("Laufwerk wurde nicht erstellt"));
                }
            }
            else
            {
                this.bDriveIsMapped = true;
            }


            // The marker is written only when a drive was found, because WriteCheckFile puts it on
            // the remote path. Until it exists, the ticks take the remap branch instead of
            // transferring.
            if (this.bDriveIsMapped == true)
                this.WriteCheckFile();
        }

        private void timerFile_Tick(object sender, EventArgs e)
        {

            // Example: with an end time of 22:00, the first tick after 22:00:00 calls
            // Application.Exit. A tick before midnight on a later day compares the same way,
            // because only TimeOfDay is used.
            if (this.ProgEndeAktiv == true)
            {
                if (System.DateTime.Now.TimeOfDay > ProgEndeZeit.TimeOfDay)
                {
                    Application.Exit();
                }
            }

            // Transfers run only while the drive reports ready and the chkfile.chk marker is
            // present on it. Otherwise the drive is mapped again if it is not ready, and the
            // marker is rewritten.
            if (this.CheckMapDrive() == true && this.CheckFileExist() == true)
            {
                // Branch order: its own protocol files go out first. Next the three Stamm pulls
                // run for this number. Then the chku files of every other number go to the remote
                // path, and this number's chku files come back.
                if (this.iFil > 0)
                {
                    CopyFilesProtokolle(this.iFil);
                    CopyFilesArtikelFil(iFil);
                    CopyFilesLieferantenFil(iFil);
                    CopyFilesGaesteFil(iFil);
                    CopyUmbuchungen();
                    CopyFilesUmbuchungZentraleToFiliale(iFil);
                }
                else
                {
                    // Head office checks protocol markers for numbers 1 to 9, moves txt files,
                    // then pulls the Stamm files of all numbers.
                    for (int i = 1; i < 10; i++)
                    {
                        CopyFilesProtokolle(i);
                    }
                    CopyNavisionTxt();
                    CopyFilesArtikel();
                    CopyFilesLieferanten();
                    CopyFilesGaeste();

                }
            }
            else
            {
                // CheckMapDrive is asked again after the remap, so the marker is rewritten only
                // when the drive answers. The transfer itself waits for the next tick.
                if (this.CheckMapDrive() == false)
                    this.MapDrive();
                if (this.CheckMapDrive() == true)
                    this.WriteCheckFile();
            }


        }
        #endregion



        #region Methods

        /// <summary>
        /// Head office move of the gaex and hoga files for numbers 1 to 9, from sSourcePathStamm to
        /// sDestPathStamm.
        /// </summary>
        private void CopyFilesGaeste()
        {
            string sFile = "";
            // A wrga.chk in the current working directory stops this method before any file is
            // touched, on every tick while it exists.
            string chkfile = "wrga.chk";
            long lSizeS = 0;
            long lSizeD = 0;

            try
            {

                if (File.Exists(chkfile))
                    return;

                for (int i = 1; i < 10; i++)
                {

                    // Example: for i = 3 the marker is gaex03.chk and the data file is
                    // hoga0310.A03.
                    sFile = sSourcePathStamm + "gaex0" + i + ".chk";

                    if (File.Exists(sFile))
                    {
                        string source = sSourcePathStamm + "hoga0" + i + "10.A0" + i;
                        FileInfo fInfo = new FileInfo(source);
                        // FileInfo.Length throws when the data file is missing even though its
                        // marker exists. The catch then logs it and the remaining numbers wait for
                        // the next tick.
                        lSizeS = fInfo.Length;
                        fInfo = null;

                        string dest = sDestPathStamm + "hoga0" + i + "10.A0" + i;

                        // The overwrite flag lets a new file replace one the receiver has not yet
                        // taken.
                        File.Copy(source, dest, true);
                        fInfo = new FileInfo(dest);
                        lSizeD = fInfo.Length;
                        // The source is deleted only when both lengths match. Otherwise it stays
                        // and is copied again on a later tick.
                        if (lSizeD == lSizeS)
                            File.Delete(source);

                        lvFileInsert(source, dest, false);
                        WriteLogFile(source, dest, lSizeS, lSizeD);


                        // The marker is moved last and only after a matching copy, so the receiver
                        // never finds a marker ahead of its data.
                        source = sFile;
                        dest = sDestPathStamm + "gaex0" + i + ".chk";
                        if (lSizeD == lSizeS)
                        {
                            File.Copy(source, dest, true);
                            File.Delete(source);
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Branch version of CopyFilesGaeste for the single number i, with no wrga.chk check.
        /// </summary>
        private void CopyFilesGaesteFil(int i)
        {


            string sFile = "";
            long lSizeS = 0;
            long lSizeD = 0;
            try
            {

                sFile = sSourcePathStamm + "gaex0" + i + ".chk";

                if (File.Exists(sFile))
                {
                    string source = sSourcePathStamm + "hoga0" + i + "10.A0" + i;
                    FileInfo fInfo = new FileInfo(source);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    string dest = sDestPathStamm + "hoga0" + i + "10.A0" + i;

                    File.Copy(source, dest, true);
                    fInfo = new FileInfo(dest);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(source);

                    lvFileInsert(source, dest, false);
                    WriteLogFile(source, dest, lSizeS, lSizeD);


                    source = sFile;
                    dest = sDestPathStamm + "gaex0" + i + ".chk";
                    if (lSizeD == lSizeS)
                    {
                        File.Copy(source, dest, true);
                        File.Delete(source);
                    }
                }



            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Same scheme as CopyFilesGaeste with liex markers, kali data files and the wrli.chk
        /// blocker. Example: i = 5 gives liex05.chk and kali0510.A05.
        /// </summary>
        private void CopyFilesLieferanten()
        {
            string sFile = "";
            string chkfile = "wrli.chk";
            long lSizeS = 0;
            long lSizeD = 0;

            try
            {

                if (File.Exists(chkfile))
                    return;

                for (int i = 1; i < 10; i++)
                {

                    sFile = sSourcePathStamm + "liex0" + i + ".chk";

                    if (File.Exists(sFile))
                    {
                        string source = sSourcePathStamm + "kali0" + i + "10.A0" + i;
                        FileInfo fInfo = new FileInfo(source);
                        lSizeS = fInfo.Length;
                        fInfo = null;

                        string dest = sDestPathStamm + "kali0" + i + "10.A0" + i;

                        File.Copy(source, dest, true);
                        fInfo = new FileInfo(dest);
                        lSizeD = fInfo.Length;
                        if (lSizeD == lSizeS)
                            File.Delete(source);

                        lvFileInsert(source, dest, false);
                        WriteLogFile(source, dest, lSizeS, lSizeD);


                        source = sFile;
                        dest = sDestPathStamm + "liex0" + i + ".chk";
                        if (lSizeD == lSizeS)
                        {
                            File.Copy(source, dest, true);
                            File.Delete(source);
                        }
                    }
                    
                }
            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Branch version of CopyFilesLieferanten for the single number i, with no wrli.chk check.
        /// </summary>
        private void CopyFilesLieferantenFil(int i)
        {


            string sFile = "";
            long lSizeS = 0;
            long lSizeD = 0;
            try
            {

                sFile = sSourcePathStamm + "liex0" + i + ".chk";

                if (File.Exists(sFile))
                {
                    string source = sSourcePathStamm + "kali0" + i + "10.A0" + i;
                    FileInfo fInfo = new FileInfo(source);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    string dest = sDestPathStamm + "kali0" + i + "10.A0" + i;

                    File.Copy(source, dest, true);
                    fInfo = new FileInfo(dest);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(source);

                    lvFileInsert(source, dest, false);
                    WriteLogFile(source, dest, lSizeS, lSizeD);


                    source = sFile;
                    dest = sDestPathStamm + "liex0" + i + ".chk";
                    if (lSizeD == lSizeS)
                    {
                        File.Copy(source, dest, true);
                        File.Delete(source);
                    }
                }

                

            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Parks a branch's new protocol batch when the remote still holds the previous one. It
        /// creates the lowest missing subfolder of sSourcePath and copies the batch into it.
        /// </summary>
        private void CreateDirectory()
        {
            try
            {

                // Example: if sSourcePath + "1" and sSourcePath + "2" exist, folder 3 is created.
                // If 1 to 99 all exist, nothing happens.
                for (int i = 1; i < 100; i++)
                {
                    string sDir = sSourcePath + i;
                    if (System.IO.Directory.Exists(sDir) == false)
                    {
                        System.IO.Directory.CreateDirectory(sDir);
                        // Setting i to 100 ends the loop after this pass, so only one folder is
                        // created per call.
                        i = 100;
                        CopyFilesInNewDirectory(sDir, true);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }

        }
        /// <summary>
        /// Drains the lowest numbered subfolder that exists, by copying its batch from the
        /// subfolder to sDestPath, then removes the folder.
        /// </summary>
        private void CheckDirectoryForFiles()
        {
            try
            {

                for (int i = 1; i < 100; i++)
                {
                    string sDir = sSourcePath + i;
                    if (System.IO.Directory.Exists(sDir) == true)
                    {
                        // Only one folder is handled per call. A later subfolder waits for a later
                        // tick.
                        i = 100;
                        CopyFilesInNewDirectory(sDir, false);
                        // Directory.Delete without recursion fails on a folder that still holds
                        // files. The exception is logged and the folder is drained again on a
                        // later tick.
                        System.IO.Directory.Delete(sDir);
                    }


                }
            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }

        }
        /// <summary>
        /// Runs CopyProtokollFilesToDestPath with one path field redirected to newDir: the
        /// destination when dest is true, the source otherwise.
        /// </summary>
        private void CopyFilesInNewDirectory(string newDir, Boolean dest)
        {

            try
            {
                // Both fields are saved before the swap and restored after the call, so later
                // transfers in the same tick use the ini paths again.
                string temp = sDestPath;

                string temp2 = sSourcePath;

                if (dest == true)
                {
                    sDestPath = newDir + "\\";
                }
                else
                {
                    sSourcePath = newDir + "\\";
                }

                // CopyProtokollFilesToDestPath catches its own exceptions, so the restore below
                // still runs when a copy fails.
                this.CopyProtokollFilesToDestPath();

                sDestPath = temp;

                sSourcePath = temp2;

            }

            catch (Exception ex)
            {
                WriteLogFile(ex);
            }

        }
        /// <summary>
        /// Moves one protocol batch per number from sSourcePath to sDestPath: five data files
        /// through CopyFiles, then the chkx marker.
        /// </summary>
        private void CopyProtokollFilesToDestPath()
        {
            string source = "";
            string dest = "";

            try
            {
                for (int i = 1; i < 10; i++)
                {
                    // A branch handles only its own number and leaves the loop after the first
                    // pass. Head office scans numbers 1 to 9.
                    int iFile = i;
                    if (iFil > 0)
                        iFile = iFil;

                    bool copySucessfull = true;

                    // Example: number 2 gives chkx02.chk on both sides.
                    source = sSourcePath + "chkx0" + iFile.ToString() + ".chk";
                    dest = sDestPath + "chkx0" + iFile.ToString() + ".chk";

                    // A batch is sent only when the source has a marker and the destination has
                    // none. A marker still waiting at the destination holds the new batch back.
                    if (File.Exists(source) && File.Exists(dest) == false)
                    {
                        // es ist eine neue Datei vorhanden

                        if (this.CopyFiles("kapr0", iFile) == false)
                        {
                            copySucessfull = false;
                        }

                        if (this.CopyFiles("karz0", iFile) == false)
                        {
                            copySucessfull = false;
                        }

                        if (this.CopyFiles("karp0", iFile) == false)
                        {
                            copySucessfull = false;
                        }

                        if (this.CopyFiles("kawe0", iFile) == false)
                        {
                            copySucessfull = false;
                        }

                        if (this.CopyFiles("kast0", iFile) == false)
                        {
                            copySucessfull = false;
                        }


                        source = sSourcePath + "chkx0" + iFile.ToString() + ".chk";
                        dest = sDestPath + "chkx0" + iFile.ToString() + ".chk";


                        copySucessfull = true;


                        if (copySucessfull == true)
                        {
                            // Kontrollfile wird nachgeschickt

                            File.Copy(source, dest, true);

                            // Once the source marker is deleted, later scans skip this number
                            // until a new batch arrives.
                            File.Delete(source);

                            // The label sits under the list view, which fills the client area.
                            this.lblFileInfo.Text = "Übertragung erfolgreich!";

                        }

                    }
                    if (iFil > 0)
                        break;

                }

            }
            catch (Exception ex)
            {

                // This overload writes the message without a timestamp.
                WriteLogFile("copyFilFile.log", ex.Message + " " + ex.Source);
            }


        }
        /// <summary>
        /// The local names are reversed here: source is the marker under sDestPath and dest is the
        /// one under sSourcePath.
        /// </summary>
        private void CopyFilesProtokolle(int iFiliale)
        {
            string source = "";
            string dest = "";
            try
            {

                source = sDestPath + "chkx0" + iFiliale.ToString() + ".chk";
                dest = sSourcePath + "chkx0" + iFiliale.ToString() + ".chk";

                // Branch with its previous batch still at the destination and a new one ready: the
                // new batch is parked in a numbered subfolder.
                if (File.Exists(source) == true && iFil > 0 && File.Exists(dest) == true)
                {
                    CreateDirectory();
                }
                else
                {
                    // Branch whose destination marker is gone: a parked batch, if any, is sent
                    // first. The check below then sees the marker that was just moved, so the
                    // local batch waits.
                    if (File.Exists(source) == false && iFil > 0)
                    {
                        CheckDirectoryForFiles();
                    }

                    // Destination free and a source marker present: the batch is sent directly.
                    if (File.Exists(source) == false && File.Exists(dest) == true)
                    {
                        // The counter is not passed on. For head office the call repeats up to
                        // nine times, and numbers already moved are skipped because their
                        // destination marker now exists.
                        for (int i = 1; i < 10; i++)
                        {
                            if (iFil > 0)
                                i = iFil;
                            this.CopyProtokollFilesToDestPath();
                            if (iFil > 0)
                                break;
                        }
                    }


                }
            }
            catch (System.Exception ex)
            {
                this.WriteLogFile(ex);
            }
        }

        /// <summary>
        /// Head office only: moves every txt file in the current working directory into a fixed
        /// folder. Nothing happens when that folder is missing.
        /// </summary>
        private void CopyNavisionTxt()
        {

            string appPath = System.IO.Directory.GetCurrentDirectory();
            // This local variable hides the sDestPath field within this method.
            string sDestPath = "d:\\garvovan_navis";

            if (!System.IO.Directory.Exists(sDestPath))
            {
                return;
            }
            System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(appPath);
            // Only the top level of the working directory is searched.
            System.IO.FileInfo[] files = di.GetFiles("*.txt");
            try
            {
                foreach (System.IO.FileInfo fi in files)
                {
                    // Example: C:\app\a.txt keeps its name and gets the fixed folder in place of
                    // C:\app.
                    String destFile = fi.FullName.Replace(fi.FullName.Substring(0, fi.FullName.LastIndexOf('\\')), sDestPath);
                    System.IO.File.Copy(fi.FullName, destFile, true);
                    System.IO.File.Delete(fi.FullName);
                }
            }
            catch (Exception ex)
            {
                this.WriteLogFile(ex);
            }
        }

        /// <summary>
        /// Head office copy of article files. Each branch has a large file (…10.A0n) and a small
        /// one (…30.A0n), blocked by wrar.chk. The control file follows based on the size check
        /// of the small file, or of the large one if the small file is missing.
        /// </summary>
        private void CopyFilesArtikel()
        {
            string sFile = "";
            // A wrar.chk in the current working directory blocks all article moves on this tick.
            string chkfile = "wrar.chk";
            long lSizeS = 0;
            long lSizeD = 0;

            try
            {

                if (File.Exists(chkfile))
                    return;

                for (int i = 1; i < 10; i++)
                {

                    // Example: for i = 3 the marker is arex03.chk, the large file kaar0310.A03 and
                    // the small file kaar0330.A03.
                    sFile = sSourcePathStamm + "arex0" + i + ".chk";

                    if (File.Exists(sFile))
                    {
                        string source = sSourcePathStamm + "kaar0" + i + "10.A0" + i;
                        FileInfo fInfo = new FileInfo(source);
                        lSizeS = fInfo.Length;
                        fInfo = null;

                        string dest = sDestPathStamm + "kaar0" + i + "10.A0" + i;

                        File.Copy(source, dest, true);
                        fInfo = new FileInfo(dest);
                        lSizeD = fInfo.Length;
                        if (lSizeD == lSizeS)
                            File.Delete(source);

                        // The large file is logged but not added to the list view.
                        WriteLogFile(source, dest, lSizeS, lSizeD);

                        //small File

                        source = string.Empty;
                        // The paths are cleared so the small file starts from empty values.
                        dest = string.Empty;

                        source = sSourcePathStamm + "kaar0" + i + "30.A0" + i;
                        // The length is read only when the small file exists, so a missing small
                        // file is skipped.
                        if (File.Exists(source))
                        {
                            fInfo = new FileInfo(source);
                            lSizeS = fInfo.Length;
                            fInfo = null;

                            dest = sDestPathStamm + "kaar0" + i + "30.A0" + i;

                            File.Copy(source, dest, true);
                            fInfo = new FileInfo(dest);
                            lSizeD = fInfo.Length;
                            if (lSizeD == lSizeS)
                                File.Delete(source);

                            lvFileInsert(source, dest, false);
                            WriteLogFile(source, dest, lSizeS, lSizeD);
                        }


                        source = sFile;
                        dest = sDestPathStamm + "arex0" + i + ".chk";
                        if (lSizeD == lSizeS)
                        {
                            File.Copy(source, dest, true);
                            File.Delete(source);
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                this.WriteLogFile("copyFilFile.log", ex.Message + " " + ex.Source);
            }


        }
        /// <summary>
        /// Branch version of CopyFilesArtikel. A missing small file is skipped, as there.
        /// </summary>
        private void CopyFilesArtikelFil(int i)
        {


            // The method runs only for the branch's own number and has no wrar.chk check.
            string sFile = "";
            long lSizeS = 0;
            long lSizeD = 0;
            try
            {

                sFile = sSourcePathStamm + "arex0" + i + ".chk";

                if (File.Exists(sFile))
                {
                    string source = sSourcePathStamm + "kaar0" + i + "10.A0" + i;
                    FileInfo fInfo = new FileInfo(source);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    string dest = sDestPathStamm + "kaar0" + i + "10.A0" + i;

                    File.Copy(source, dest, true);
                    fInfo = new FileInfo(dest);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(source);

                    // If the small file exists, its sizes replace these, and they decide whether
                    // the marker moves.
                    WriteLogFile(source, dest, lSizeS, lSizeD);


                    //small file
                    source = sSourcePathStamm + "kaar0" + i + "30.A0" + i;
                    if (File.Exists(source))
                    {
                        fInfo = new FileInfo(source);
                        lSizeS = fInfo.Length;
                        fInfo = null;

                        dest = sDestPathStamm + "kaar0" + i + "30.A0" + i;

                        File.Copy(source, dest, true);
                        fInfo = new FileInfo(dest);
                        lSizeD = fInfo.Length;
                        if (lSizeD == lSizeS)
                            File.Delete(source);

                        lvFileInsert(source, dest, false);
                        WriteLogFile(source, dest, lSizeS, lSizeD);
                    }

                    source = sFile;
                    dest = sDestPathStamm + "arex0" + i + ".chk";
                    if (lSizeD == lSizeS)
                    {
                        File.Copy(source, dest, true);
                        File.Delete(source);
                    }
                }



            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Sends the chku batches of every number except the branch's own to the remote path.
        /// Example: iFil = 4 handles 1 to 3 and 5 to 9.
        /// </summary>
        private void CopyUmbuchungen()
        {
            try
            {
                for (int i = 1; i < 10; i++)
                {

                    if (i != iFil)
                        CopyFilesUmbuchungFilToZentralDirectory(i);

                }
            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Branch send of one chku batch from sSourcePath (local) to sDestPath (remote).
        /// </summary>
        private void CopyFilesUmbuchungFilToZentralDirectory(int i)
        {

            string source = "";
            string dest = "";
            long lSizeS = 0;
            long lSizeD = 0;

            try
            {

                // Example: i = 2 uses chku02.chk with kawe0210.U02 and kast0210.U02.
                source = sSourcePath + "chku0" + i + ".chk";
                dest = sDestPath + "chku0" + i + ".chk";

                // A marker still on the remote means the previous batch has not been taken, so
                // nothing is sent.
                if (File.Exists(dest))
                    return;

                if (File.Exists(source))
                {
                    string s = sSourcePath + "kawe0" + i + "10.U0" + i;
                    FileInfo fInfo = new FileInfo(s);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    string d = sDestPath + "kawe0" + i + "10.U0" + i;

                    File.Copy(s, d, true);
                    fInfo = new FileInfo(d);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(s);

                    lvFileInsert(s, d, false);
                    WriteLogFile(s, d, lSizeS, lSizeD);

                    // lSizeS and lSizeD are overwritten here, so only the kast file's lengths
                    // decide whether the marker moves.
                    s = sSourcePath + "kast0" + i + "10.U0" + i;
                    fInfo = new FileInfo(s);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    d = sDestPath + "kast0" + i + "10.U0" + i;

                    File.Copy(s, d, true);
                    fInfo = new FileInfo(d);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(s);

                    lvFileInsert(s, d, false);
                    WriteLogFile(s, d, lSizeS, lSizeD);

                    //copy chkfile

                    s = source;
                    d = sDestPath + "chku0" + i + ".chk";
                    if (lSizeD == lSizeS)
                    {
                        File.Copy(s, d, true);
                        File.Delete(s);
                    }
                }

            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }

        }
        /// <summary>
        /// Reverse of CopyFilesUmbuchungFilToZentralDirectory for the branch's own number: it pulls
        /// the chku batch from the remote path into the local folder.
        /// </summary>
        private void CopyFilesUmbuchungZentraleToFiliale(int i)
        {

            string source = "";
            string dest = "";
            long lSizeS = 0;
            long lSizeD = 0;

            // temp is the local folder and temp2 the remote one, because a branch sets sSourcePath
            // to LocalPath.
            string temp = this.sSourcePath;
            string temp2 = this.sDestPath;

            try
            {

                source = temp2 + "chku0" + i + ".chk";
                dest = temp + "chku0" + i + ".chk";

                // A local marker still present means the last pulled batch is unprocessed, so
                // nothing is copied.
                if (File.Exists(dest))
                    return;

                if (File.Exists(source))
                {
                    string s = temp2 + "kawe0" + i + "10.U0" + i;
                    FileInfo fInfo = new FileInfo(s);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    string d = temp + "kawe0" + i + "10.U0" + i;

                    File.Copy(s, d, true);
                    fInfo = new FileInfo(d);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(s);

                    lvFileInsert(s, d, false);
                    WriteLogFile(s, d, lSizeS, lSizeD);

                    s = temp2 + "kast0" + i + "10.U0" + i;
                    fInfo = new FileInfo(s);
                    lSizeS = fInfo.Length;
                    fInfo = null;

                    d = temp + "kast0" + i + "10.U0" + i;

                    File.Copy(s, d, true);
                    fInfo = new FileInfo(d);
                    lSizeD = fInfo.Length;
                    if (lSizeD == lSizeS)
                        File.Delete(s);

                    lvFileInsert(s, d, false);
                    WriteLogFile(s, d, lSizeS, lSizeD);

                    //copy chkfile

                    s = source;
                    d = temp + "chku0" + i + ".chk";
                    if (lSizeD == lSizeS)
                    {
                        File.Copy(s, d, true);
                        File.Delete(s);
                    }
                }

            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }

        }

        /// <summary>
        /// Copies one protocol file and reports success only when both lengths match.
        /// </summary>
        private bool CopyFiles(string sPartOfFile, int iFiliale)
        {
            long lSizeS = 0;
            long lSizeD = 0;
            try
            {

                // Example: prefix kapr0 and number 2 give kapr0210.#02 in both folders.
                string source = sSourcePath + sPartOfFile + iFiliale + "10.#0" + iFiliale;
                FileInfo fInfo = new FileInfo(source);
                // A missing source throws here, before the existence check below. The catch logs
                // it and returns false.
                lSizeS = fInfo.Length;
                fInfo = null;

                string dest = sDestPath + sPartOfFile + iFiliale + "10.#0" + iFiliale;

                // The label shows the file in progress. It changes only when the timer tick
                // returns to the message loop.
                this.lblFileInfo.Text = "Transfer " + source + " nach " + dest;

                if (File.Exists(source))
                    File.Copy(source, dest, true);
                fInfo = new FileInfo(dest);
                lSizeD = fInfo.Length;

                lvFileInsert(source, dest, false);
                WriteLogFile(source, dest, lSizeS, lSizeD);

                // On a length mismatch the source is kept and a line goes to the log, so the file
                // can be sent again with the next batch.
                if (lSizeS != lSizeD)
                {

                    System.IO.StreamWriter log = new System.IO.StreamWriter("copyFilFile.log", true);

                    log.WriteLine(System.DateTime.Now.ToString() + " CopyFileException: File nicht vollständig übertragen");
                    log.Close();
                    return false;
                }
                else
                {
                    File.Delete(source);
                    return true;
                }


            }
            catch (Exception ex)
            {
                this.WriteLogFile(ex);
                return false;
            }

        }

        /// <summary>
        /// Double-clicking the tray icon does nothing. The tray menu's Öffnen entry shows the
        /// window.
        /// </summary>
        private void notifyIcon1_MouseDoubleClick(object sender, MouseEventArgs e)
        {
        }       

        /// <summary>
        /// Each entry records both paths and the current local time. Failures here are logged and
        /// never reach the caller.
        /// </summary>
        private void lvFileInsert(string source, string dest, bool fehler)
        {
            try
            {
                string item;

                if (fehler)
                {
                    item = "Copy " + source + " to " + dest + " at " + DateTime.Now;
                }
                else
                {
                    item = "Copy " + source + " to " + dest + " at " + DateTime.Now;
                }

                this.lvFile.Items.Add(new ListViewItem(item));

            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
            }
        }
        /// <summary>
        /// Writes one line per copy, with both paths and lengths, to copyFilFile.log in the current
        /// working directory. Write errors are swallowed so logging never interrupts a transfer.
        /// </summary>
        private void WriteLogFile(string source, string dest, long SizeSource, long SizeDest)
        {
            System.IO.StreamWriter log = null;
            try
            {
                log = new System.IO.StreamWriter("copyFilFile.log", true);
                log.WriteLine("CopyFile: Datum + " + System.DateTime.Now.ToString() + " " + "Quelle: " + source + "Größe: " + SizeSource.ToString() + " -> Ziel: " + dest + " Größe: " + SizeDest.ToString());
            }
            catch { }
            finally
            {
                if (log != null)
                    log.Close();
            }
        }
        /// <summary>
        /// Used by CheckMapDrive, whose message already carries a timestamp, so that line shows the
        /// time twice.
        /// </summary>
        private void WriteLogFile(string message)
        {
            System.IO.StreamWriter log = null;
            try
            {
                log = new System.IO.StreamWriter("copyFilFile.log", true);
                log.WriteLine("Message: Datum + " + System.DateTime.Now.ToString() + " " + message);
            }
            catch { }
            finally
            {
                if (log != null)
                    log.Close();
            }
        }
        /// <summary>
        /// Every logged exception keeps its message and source, but not its stack trace.
        /// </summary>
        private void WriteLogFile(Exception e)
        {
            System.IO.StreamWriter log = null;
            try
            {
                log = new System.IO.StreamWriter("copyFilFile.log", true);
                log.WriteLine(System.DateTime.Now.ToString() + " " + "CopyFileException: " + e.Message + " " + e.Source);
            }
            catch { }
            finally
            {
                if (log != null)
                    log.Close();
            }
        }
        /// <summary>
        /// Writes to the file named by the caller, without a timestamp.
        /// </summary>
        private void WriteLogFile(string filename, string message)
        {
            System.IO.StreamWriter log = null;
            try
            {
                log = new System.IO.StreamWriter(filename, true);
                log.WriteLine("CopyFileException: " + message);
            }
            catch { }
            finally
            {
                if (log != null)
                    log.Close();
            }
        }

        /// <summary>
        /// Handles both Beenden entries, in the tray menu and in the Datei menu.
        /// </summary>
        private void beendenToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            Application.Exit();
        }
        /// <summary>
        /// Handles both Öffnen entries and restores the window from minimized.
        /// </summary>
        private void öffnenToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            this.Visible = true;
            this.Show();
            this.BringToFront();
            WindowState = FormWindowState.Normal;
        }
        /// <summary>
        /// The form is hidden as soon as it first appears, so it starts in the tray only.
        /// </summary>
        private void frmCpyFiles_Shown(object sender, EventArgs e)
        {
            this.Hide();
        }
        /// <summary>
        /// Any resize, including minimizing, sends the window back to the tray.
        /// </summary>
        private void frmCpyFiles_SizeChanged(object sender, EventArgs e)
        {
            this.Hide();
        }
        /// <summary>
        /// Drops any existing mapping of the letter, then maps the share, with credentials only
        /// when both user and password are set. Explorer opens on the drive when it is then ready.
        /// It always returns true, even after a failure.
        /// </summary>
        private bool MapDrive()
        {
            try
            {
                string sCom = string.Empty;
                // Removing the old mapping first lets a stale or disconnected letter be reused.
                // The wait keeps the delete from racing the new mapping.
                sCom = "USE " + drivetomap + " /delete";
                Process proc = Process.Start("net.exe", sCom);
                proc.WaitForExit();


                if (!string.IsNullOrEmpty(password) && !string.IsNullOrEmpty(user))
                {
                    sCom = "USE " + drivetomap + " " + sharename + " " + password + " /user:" + user;
                }
                else
                {
                    sCom = "USE " + drivetomap + " " + sharename;
                }


                // The wait lets the mapping finish before the drive is checked.
                proc = Process.Start("net.exe", sCom);
                proc.WaitForExit();
                if (this.CheckMapDrive() == true)
                    Process.Start("explorer.exe", drivetomap + "\\");
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Fehler beim erstellen des Laufwerkes! " + e.Message);
            }
            return true;
        }
        private bool CheckMapDrive()
        {

            try
            {
                // A drive setting that names a folder (a mount point, as on Linux) is ready when the
                // folder is there.
                if (System.IO.Directory.Exists(drivetomap))
                    return true;
                System.IO.DriveInfo[] drives = System.IO.DriveInfo.GetDrives();

                foreach (System.IO.DriveInfo drive in drives)
                {
                    // The match ignores case and uses Contains. Example: drivetomap "x:" matches
                    // the drive named "X:\".
                    if (drive.Name.ToUpper().Contains(drivetomap.ToUpper()))
                    {
                        // The flag and log line follow the drive being listed, not IsReady.
                        if (driveIsReady == false)
                        {
                            this.WriteLogFile(System.DateTime.Now.ToString() + " " + drivetomap + " is ready");
                            driveIsReady = true;
                        }
                        // A drive that is listed but not ready returns false, which sends the tick
                        // into the remap branch.
                        return drive.IsReady;
                    }

                }

                // Clearing the flag lets the next appearance of the drive be logged again.
                this.driveIsReady = false;
                return false;


            }
            catch (Exception ex)
            {
                WriteLogFile(ex);
                return false;
            }


        }
        /// <summary>
        /// Both branches resolve to the ini RemotePath, because a branch uses it as sDestPath and
        /// head office as sSourcePath.
        /// </summary>
        private bool WriteCheckFile()
        {
            string source = "";
            if (this.iFil > 0)
                source = this.sDestPath + "chkfile.chk";
            else
                source = this.sSourcePath + "chkfile.chk";

            try
            {

                // The writer replaces any existing marker. A failure is logged and returns false,
                // and the caller in Load ignores the result.
                System.IO.StreamWriter file = new System.IO.StreamWriter(source);
                file.WriteLine("chkfile.chk");
                file.Close();
                return true;
            }
            catch (Exception ex)
            {
                this.WriteLogFile(ex);
                return false;
            }

        }
        /// <summary>
        /// Checks the same RemotePath marker that WriteCheckFile writes. The tick handler transfers
        /// only while it is found.
        /// </summary>
        private bool CheckFileExist()
        {
            string source = "";
            if (this.iFil > 0)
                source = this.sDestPath + "chkfile.chk";
            else
                source = this.sSourcePath + "chkfile.chk";

            return System.IO.File.Exists(source);
        }
        #endregion

    }


}
