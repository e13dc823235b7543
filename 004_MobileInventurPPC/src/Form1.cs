/*
 * Runs the stock-count screen for one location with a barcode scanner. Article lines are loaded
 * into memory at start, and a typed or scanned article number or EAN code is looked up. The user
 * keys a quantity on the on-screen keypad, plus grams and a unit count for some articles. Saving
 * appends a pipe-separated record to the inventory file or merges it into the existing one. The
 * static flag ArtBestandGesperrt and the GotFocus handlers lock focus to either the article box or
 * the quantity box, and tBox names the box that keypad presses and scans write into.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Symbol;
using Symbol.Barcode;
using Symbol.Exceptions;
using System.Threading;
using System.IO;

namespace MobileInventurPPC
{
    public partial class Form1 : System.Windows.Forms.Form
    {
        #region private fields and methods

        /// <summary>
        /// Paths of the article master file, the inventory output file and the temporary file used
        /// when merging records; all three come from Master.
        /// </summary>
        private static string fileArtikel = Master.fileArtikel;
        private static string fileInventur = Master.fileInventur;
        private static string fileInventur1 = Master.fileInventur1;
        /// <summary>
        /// Full location text passed to the constructor and shown in the header label; lager_nr
        /// holds its first two characters and is written as the location field of every inventory
        /// record.
        /// </summary>
        private static string lager_text;
        private static string lager_nr;
        /// <summary>
        /// True once the comma key has been pressed for the current quantity, which switches keypad
        /// digits from the integer part to the decimals.
        /// </summary>
        private bool komma = false;
        /// <summary>
        /// Focus lock shared by all handlers: true means no article is loaded and input goes to the
        /// article-number box; false means an article is loaded and input goes to the quantity box.
        /// Because it is static, it keeps its value between Form1 instances, so Form1_Load resets
        /// it.
        /// </summary>
        private static bool ArtBestandGesperrt = true;
        /// <summary>
        /// Set by btnSpeichern_Click when the inventory file already holds a line for this article
        /// and location; erfassterArtikel then keeps that line so its values can be added to the
        /// new count.
        /// </summary>
        private static bool ArtBereitsErfasst = false;
        private static string erfassterArtikel;
        /// <summary>
        /// Quantity text used around the Bestandsrechner dialog; btnBestandsrechner_Click reads it
        /// after the dialog closes and then resets it to "0,000".
        /// </summary>
        public static string teilmenge;
        /// <summary>
        /// Next decimal position to fill after the comma, counting from 1; once it exceeds
        /// nachkommaMax, further decimal digits are ignored.
        /// </summary>
        private int dezimalstelle = 1;
        /// <summary>
        /// The quantity box holds at most six integer digits and exactly three decimals, e.g.
        /// "123456,789"; btnSpeichern_Click relies on this shape when it strips the comma to get
        /// nine digits.
        /// </summary>
        private int vorkommaMax = 6;
        private int nachkommaMax = 3;

        /// <summary>
        /// Scanner handle and the buffer a read is delivered into; both are created in
        /// InitScanReader and released in TermReader.
        /// </summary>
        private Reader MyReader = null;
        private ReaderData MyReaderData = null;
        /// <summary>
        /// Every line of the article file, kept in memory, so each lookup is a linear scan over
        /// fixed-width records.
        /// </summary>
        List<string> ArtikelListe = new List<string>();
        /// <summary>
        /// Target of keypad presses and scans, replaced by the GotFocus handlers with the focused
        /// box. It starts as a TextBox that is not on the form, so keypad input before any box is
        /// focused changes nothing visible.
        /// </summary>
        private TextBox tBox = new TextBox();

        #endregion private fields and methods

        /// <summary>
        /// l must have at least two characters, because Substring(0, 2) throws otherwise; those two
        /// characters become the location number.
        /// </summary>
        public Form1(string l)
        {
            InitializeComponent();
            lager_text = l;
            lager_nr = lager_text.Substring(0, 2);
        }        
        
        /// <summary>
        /// Resets the static state, which may still hold values from an earlier instance, then
        /// clears the boxes, starts the scanner and reads the whole article file in code page 1252.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            // Lagertext in Labelfeld anzeigen
            labelLager.Text = lager_text;
            // Button Bestandsrechner gesperrt
            btnBestandsrechner.Enabled = false;
            ArtBestandGesperrt = true;
            ArtBereitsErfasst = false;
            // Komma und Dezimalstellen zurücksetzen
            komma = false;
            dezimalstelle = 1;
            // alle Textboxen löschen            
            TextBoxLoeschen();                        

            // Scanner Initialisieren
            InitScanReader();            

            // Artikelliste laden
            StreamReader reader = new StreamReader(fileArtikel, System.Text.Encoding.GetEncoding(1252));
            string zeile;
            // Reads until ReadLine returns null at end of file; an empty file leaves ArtikelListe
            // empty, so every lookup then reports the article as not found.
            while ((zeile = reader.ReadLine()) != null)
            {
                ArtikelListe.Add(zeile);
            }
        }

        #region Scanner Module

        /// <summary>
        /// The reader is enabled before a read is submitted, and StartRead runs last so the first
        /// scan can arrive as soon as the form has loaded.
        /// </summary>
        private void InitScanReader()
        {
            // Create a new reader instance
            MyReader = new Reader();

            // Enable the reader
            MyReader.Actions.Enable();

            // Create the SDK data object
            MyReaderData = new ReaderData(ReaderDataTypes.Text, ReaderDataLengths.MaximumLabel);
            if (MyReader != null)
                StartRead();
        }

        /// <summary>
        /// Returns without reading unless InitScanReader has created both the reader and its data
        /// buffer.
        /// </summary>
        private void StartRead()
        {
            if ((MyReader == null) || (MyReaderData == null))
                return;
            try
            {
                // Submit a read
                MyReader.ReadNotify -= new EventHandler(MyReader_ReadNotify);
                // Removing the handler first keeps a single subscription, because StartRead is
                // called again after every successful scan; without it each call would add another
                // handler and one scan would fire several callbacks.
                MyReader.ReadNotify += new EventHandler(MyReader_ReadNotify);
                MyReader.Actions.Read(MyReaderData);
            }
            catch (OperationFailureException ex)
            {
                MessageBox.Show("StartRead\nOperation Failure\n" + ex.Message + "\nResult = " +
                (Results)ex.Result);
                // An incompatible-read result ends the screen: closing the form also runs
                // TermReader through Form1_Closing.
                if ((Results)ex.Result == Results.E_SCN_READINCOMPATIBLE)
                {
                    MessageBox.Show("The application will now exit.");
                    Close();
                }
            }
            catch (InvalidRequestException ex)
            {
                MessageBox.Show("StartRead\nInvalid Request\n" + ex.Message);
            }
            catch (InvalidIndexerException ex)
            {
                MessageBox.Show("StartRead\nInvalid Indexer\n" + ex.Message);
            }
        }

        /// <summary>
        /// Runs after each completed read. A successful scan is used only while tBox is the
        /// article-number box; the code is then written there and EnterTaste is called with a
        /// synthetic Enter key, so the same lookup runs as for a typed number. After a successful
        /// read another read is armed.
        /// </summary>
        private void MyReader_ReadNotify(object sender, EventArgs e)
        {
            // Get the read results
            ReaderData TheReaderData = MyReader.GetNextReaderData();

            // Check the result
            if (TheReaderData.Result == Results.SUCCESS)
            {
                // Indicate area scanned over
                string szCodeType = TheReaderData.Source + " " + TheReaderData.Text;

                // Bind the text to the article number box.
                if (tBox == textBoxArtNr)
                {                 
                    tBox.Text = TheReaderData.Text;
                    EnterTaste(new object(), new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter));                    
                }
                // Read again
                StartRead();
            }
            else
            {
                string strResult = "Read Failed\nResult = " + TheReaderData.Result.ToString();
                MessageBox.Show(strResult, "ReadNotify");
            }
        }

        #endregion Scanner Module

        #region UI-Manager

        /// <summary>
        /// Together with textBoxArtBestand_GotFocus this enforces the focus lock: while an article
        /// is loaded, focus arriving here is passed on to the quantity box; otherwise this box
        /// becomes the keypad target.
        /// </summary>
        private void textBoxArtNr_GotFocus(object sender, EventArgs e)
        {
            if (ArtBestandGesperrt == false)
            {
                textBoxArtBestand.Focus();
            }
            else
            {
                tBox = (TextBox)sender;            
            }
        }

        /// <summary>
        /// Mirror of textBoxArtNr_GotFocus: the quantity box accepts focus only once an article is
        /// loaded; before that, focus goes back to the article-number box.
        /// </summary>
        private void textBoxArtBestand_GotFocus(object sender, EventArgs e)
        {
            if (ArtBestandGesperrt == true)
            {
                textBoxArtNr.Focus();
            }
            else
            {
                tBox = (TextBox)sender;
            }
        }

        /// <summary>
        /// The gram box can be used only for articles whose M/G flag is "G". With no article loaded
        /// it sends focus to the article box, and with "M" to the quantity box. For "G" it becomes
        /// the keypad target, and an empty box starts at "0", which btnZiffer_Click replaces with
        /// the first digit pressed.
        /// </summary>
        private void textBoxGramm_GotFocus(object sender, EventArgs e)
        {
            // Fokus nur auf eingelesene Artikel mit M/G = M oder G 
            if (textBoxArtMG.Text == string.Empty)
            {
                textBoxArtNr.Focus();
            }
            if (textBoxArtMG.Text == "M")
            {
                textBoxArtBestand.Focus();
            }

            if (textBoxArtMG.Text == "G")
            {
                // falls leer initialisieren mit 0
                if (textBoxGramm.Text == string.Empty)
                {
                    tBox = (TextBox)sender;
                    tBox.Text = "0";                                  
                }
                else
                {
                    tBox = (TextBox)sender;   
                }
            }
        }

        /// <summary>
        /// Same rules as textBoxGramm_GotFocus, applied to the unit-count box.
        /// </summary>
        private void textBoxAnzahlEinheiten_GotFocus(object sender, EventArgs e)
        {
            // Fokus nur auf eingelesene Artikel mit M/G = M oder G

            if (textBoxArtMG.Text == string.Empty)
            {
                textBoxArtNr.Focus();
            }
            if (textBoxArtMG.Text == "M")
            {
                textBoxArtBestand.Focus();
            }

            if (textBoxArtMG.Text == "G")
            {
                // falls leer initialisieren mit 0
                if (textBoxAnzahlEinheiten.Text == string.Empty)
                {
                    tBox = (TextBox)sender;
                    tBox.Text = "0";
                }
                else
                {
                    tBox = (TextBox)sender;
                }
            }
        }

        /// <summary>
        /// All keypad buttons share this handler, and it branches on the button's Text, so the
        /// captions "C", "," and the digits must stay as they are. What a press does depends on
        /// which box tBox currently points to.
        /// </summary>
        private void btnZiffer_Click(object sender, EventArgs e)
        {
            // Menge von Fokus abhängig durch abwechselnden Klick auf [ , ] dezimalisieren
            Button btn = new Button();
            btn = (Button)sender;

            // wenn reset
            if (btn.Text == "C")
            {
                // Clearing the quantity restores the "0,000" template and the comma state rather
                // than emptying the box, because the digit logic below needs a comma in the text.
                if (tBox == textBoxArtBestand)
                {
                    tBox.Text = "0,";
                    for (int i = 0; i < nachkommaMax; i++)
                    {
                        tBox.Text += "0";
                    }
                    komma = false;
                    dezimalstelle = 1;                    
                }
                else
                {
                    tBox.Text = string.Empty;
                    tBox.Focus();
                }
            }
            else
            {
                // TextBox ArtNr                
                if (tBox == textBoxArtNr)
                {
                    // The article number and EAN take digits only; the comma key is ignored here.
                    if (btn.Text != ",")
                    {
                        tBox.Focus();
                        tBox.Text = tBox.Text + btn.Text;
                    }
                }
                // TextBox Menge
                if (tBox == textBoxArtBestand)
                {
                    tBox.Focus();
                    // The quantity is split at its comma; for "52,000", intKomma is 2 and vorKomma
                    // is "52".
                    int intKomma = tBox.Text.LastIndexOf(",");
                    int intLenght = tBox.Text.Length;
                    string vorKomma = tBox.Text.Substring(0, intKomma);
                    string nachKomma = tBox.Text.Substring(intKomma + 1, intLenght - (intKomma + 1));

                    // falls Komma geklickt wurde dezimalisieren
                    if (btn.Text == ",")
                    {
                        // The comma key only switches to decimal entry; the comma itself is
                        // already in the text.
                        komma = true;
                        return;
                    }
                    else if (komma == false)
                    {
                        // Ziffern vor Komma erfassen
                        if (vorKomma.Length == vorkommaMax)
                        {
                            // A seventh integer digit is ignored.
                            return;
                        }
                        else
                        {
                            // A leading zero is replaced rather than kept: from "0,000", pressing
                            // 5 gives "5,000", and pressing 0 leaves "0,000". Otherwise the digit
                            // is inserted before the comma, so pressing 2 on "5,000" gives
                            // "52,000".
                            if (tBox.Text.StartsWith("0"))
                            {
                                tBox.Text = btn.Text + tBox.Text.Substring(1, tBox.Text.Length - 1);
                            }
                            else
                            {
                                tBox.Text = tBox.Text.Insert(intKomma, btn.Text);
                            }
                        }
                    }
                    else
                    {
                        // Ziffern nach Komma maskiert erfassen
                        if (dezimalstelle > nachkommaMax)
                        {
                            return;
                        }
                        else
                        {
                            int i = nachkommaMax - dezimalstelle;
                            // Overwrites the zero at position dezimalstelle after the comma and
                            // keeps the remaining decimals. On "52,000" with dezimalstelle 1,
                            // "52," + "7" + "00" gives "52,700"; the next digit 4 with
                            // dezimalstelle 2 gives "52,740". After three decimals, further digits
                            // are ignored until C or a reset.
                            tBox.Text = tBox.Text.Substring(0, intKomma + dezimalstelle) + btn.Text + tBox.Text.Substring(tBox.Text.Length - nachkommaMax + dezimalstelle, nachkommaMax - dezimalstelle);
                            dezimalstelle++;
                        }
                    }
                }
                
                // TextBox Gramm
                if (tBox == textBoxGramm)
                {
                    if (btn.Text != ",")
                    {
                        // The gram value is limited to five digits, matching its five-character
                        // field in the inventory record; a lone "0" is replaced by the first
                        // digit.
                        if (textBoxGramm.Text.Length < 5)
                        {
                           if (textBoxGramm.Text == "0")
                            {
                                tBox.Focus();
                                tBox.Text = btn.Text;
                            }
                            else
                            {
                                tBox.Focus();
                                tBox.Text = tBox.Text + btn.Text;
                            }
                        }
                    }
                }
                
                // TextBox Anzahl Einheiten
                if (tBox == textBoxAnzahlEinheiten)
                {
                    if (btn.Text != ",")
                    {
                        // The unit count is limited to two digits, matching its two-character
                        // field in the inventory record.
                        if (textBoxAnzahlEinheiten.Text.Length < 2)
                        {
                            if (textBoxAnzahlEinheiten.Text == "0")
                            {
                                tBox.Focus();
                                tBox.Text = btn.Text;
                            }
                            else
                            {
                                tBox.Focus();
                                tBox.Text = tBox.Text + btn.Text;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the article from the article-number box. It does nothing while an article is
        /// already loaded, so a second press cannot overwrite the current entry; EnterTaste repeats
        /// the same lookup.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (ArtBestandGesperrt == false)
            {
                return;
            }

            if (textBoxArtNr.Text == string.Empty)
            {
                return;
            }
           
            // Up to five characters are treated as an article number, longer input as an EAN code.
            // The number is left-padded with zeros, so "42" is compared as "00042" with the first
            // five characters of each article line.
            if (textBoxArtNr.Text.Length <= 5)
            {
                // falls ArtNr  führende Nullen fehlen ergänzen
                string ArtNr = textBoxArtNr.Text.PadLeft(5, '0');
                // Artikel suchen
                foreach (string a in ArtikelListe)
                {
                    // Artikelnummer in Artikel stimmt mit Artikelnummer in Edit TextBox überein
                    string[] s = a.Split('|');
                    if (a.Substring(0, 5) == ArtNr)
                    {
                        // Relevante Artikelinfos in den Edit TextBoxen anzeigen
                        textBoxEAN_Code.Text = a.Substring(32, 13);
                        // Fixed-width article record: characters 0–4 hold the article number, 6–25
                        // the description, 27–30 the unit, 32–44 the first of five 13-character
                        // EAN fields, and 102 the M/G flag.
                        textBoxArtBez.Text = a.Substring(6, 20);
                        textBoxArtME.Text = a.Substring(27, 4);
                        textBoxArtMG.Text = a.Substring(102, 1);
                        // The lock must be released before the quantity box is focused; otherwise
                        // textBoxArtBestand_GotFocus would send focus back to the article box and
                        // tBox would not point to the quantity box.
                        ArtBestandGesperrt = false;
                        // Button Bestandsrechner freigegeben
                        btnBestandsrechner.Enabled = true;
                        // Menge initialisieren                        
                        textBoxArtBestand.Focus();
                        // tBox now refers to the quantity box through its GotFocus handler, so
                        // this sets the quantity to "0,000", the template btnZiffer_Click edits.
                        tBox.Text = "0,";
                        for (int i = 0; i < nachkommaMax; i++)
                        {
                            tBox.Text += "0";
                        }
                        // Suche beenden
                        return;
                    }
                }
                // Artikel nicht gefunden, ungültige Artikelnummer
                MessageBox.Show("Artikel nicht gefunden!");
                // An unknown number clears every box and leaves the lock set, so input returns to
                // the article box.
                TextBoxLoeschen();
            }
            else
            {
                // falls EAN Code führende Nullen hat entfernen
                string EAN_Code = VornullenEntfernen(tBox.Text);

                // Leading zeros are stripped on both sides before comparing, so an input of
                // "00012345" matches a stored field "0000000012345". The five EAN fields start at
                // 32, 46, 60, 74 and 88, each 13 characters long, and the first matching article
                // wins.
                foreach (string a in ArtikelListe)
                {
                    // EAN Codes in Artikel vergleichen mit EAN_Code
                    string EAN_Code_1 = VornullenEntfernen(a.Substring(32, 13));
                    string EAN_Code_2 = VornullenEntfernen(a.Substring(46, 13));
                    string EAN_Code_3 = VornullenEntfernen(a.Substring(60, 13));
                    string EAN_Code_4 = VornullenEntfernen(a.Substring(74, 13));
                    string EAN_Code_5 = VornullenEntfernen(a.Substring(88, 13));
                    if ((EAN_Code == EAN_Code_1) || (EAN_Code == EAN_Code_2) || (EAN_Code == EAN_Code_3) || 
                        (EAN_Code == EAN_Code_4) || (EAN_Code == EAN_Code_5))
                    {
                        // Relevante Artikelinfos in den Edit TextBoxen anzeigen
                        textBoxArtNr.Text = a.Substring(0, 5);
                        // The EAN box shows the entered code without its leading zeros, not the
                        // stored field.
                        textBoxEAN_Code.Text = EAN_Code;
                        textBoxArtBez.Text = a.Substring(6, 20);
                        textBoxArtME.Text = a.Substring(27, 4);
                        textBoxArtMG.Text = a.Substring(102, 1);
                        ArtBestandGesperrt = false;
                        // Button Bestandsrechner freigegeben
                        btnBestandsrechner.Enabled = true;
                        // Menge initialisieren                        
                        textBoxArtBestand.Focus();
                        tBox.Text = "0,";
                        for (int i = 0; i < nachkommaMax; i++)
                        {
                            tBox.Text += "0";
                        }
                        // Suche beenden
                        return;
                    }
                }
                // EAN Code nicht gefunden in Artikelliste
                MessageBox.Show("Kein Artikel mit diesem EAN-Code!");
                TextBoxLoeschen();                
            }
        }

        /// <summary>
        /// Removes all leading zeros; a string of only zeros becomes empty.
        /// </summary>
        private string VornullenEntfernen(string s)
        {
            string EAN_Code = s;
            EAN_Code = EAN_Code.TrimStart('0');            
            return EAN_Code;
        }

        /// <summary>
        /// Key handler for the article box, also called by MyReader_ReadNotify after a scan. Only
        /// Enter triggers the lookup, which matches btnOK_Click except that it does not check
        /// whether an article is already loaded.
        /// </summary>
        private void EnterTaste(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Enter)
            {
                if (textBoxArtNr.Text == string.Empty)
                {
                    return;
                }

                if (textBoxArtNr.Text.Length <= 5)
                {
                    // falls ArtNr  führende Nullen fehlen ergänzen
                    string ArtNr = textBoxArtNr.Text.PadLeft(5, '0');
                    // Artikel suchen
                    foreach (string a in ArtikelListe)
                    {
                        // Artikelnummer in Artikel stimmt mit Artikelnummer in Edit TextBox überein
                        if (a.Substring(0, 5) == ArtNr)
                        {
                            // Relevante Artikelinfos in den Edit TextBoxen anzeigen
                            textBoxEAN_Code.Text = a.Substring(32, 13);
                            textBoxArtBez.Text = a.Substring(6, 20);
                            textBoxArtME.Text = a.Substring(27, 4);
                            textBoxArtMG.Text = a.Substring(102, 1);
                            ArtBestandGesperrt = false;
                            // Button Bestandsrechner freigegeben
                            btnBestandsrechner.Enabled = true;
                            // Menge initialisieren                        
                            textBoxArtBestand.Focus();
                            tBox.Text = "0,";
                            for (int i = 0; i < nachkommaMax; i++)
                            {
                                tBox.Text += "0";
                            }
                            // Suche beenden
                            return;
                        }
                    }
                    // Artikel nicht gefunden, ungültige Artikelnummer
                    MessageBox.Show("Artikel nicht gefunden!");
                    TextBoxLoeschen();
                }
                else
                {
                    // falls EAN Code führende Nullen hat entfernen
                    string EAN_Code = VornullenEntfernen(tBox.Text);

                    foreach (string a in ArtikelListe)
                    {
                        // EAN Codes in Artikel vergleichen mit EAN_Code
                        string EAN_Code_1 = VornullenEntfernen(a.Substring(32, 13));
                        string EAN_Code_2 = VornullenEntfernen(a.Substring(46, 13));
                        string EAN_Code_3 = VornullenEntfernen(a.Substring(60, 13));
                        string EAN_Code_4 = VornullenEntfernen(a.Substring(74, 13));
                        string EAN_Code_5 = VornullenEntfernen(a.Substring(88, 13));
                        if ((EAN_Code == EAN_Code_1) || (EAN_Code == EAN_Code_2) || (EAN_Code == EAN_Code_3) ||
                            (EAN_Code == EAN_Code_4) || (EAN_Code == EAN_Code_5))
                        {
                            // Relevante Artikelinfos in den Edit TextBoxen anzeigen
                            textBoxArtNr.Text = a.Substring(0, 5);
                            textBoxEAN_Code.Text = EAN_Code;
                            textBoxArtBez.Text = a.Substring(6, 20);
                            textBoxArtME.Text = a.Substring(27, 4);
                            textBoxArtMG.Text = a.Substring(102, 1);
                            ArtBestandGesperrt = false;
                            // Button Bestandsrechner freigegeben
                            btnBestandsrechner.Enabled = true;
                            // Menge initialisieren                        
                            textBoxArtBestand.Focus();
                            tBox.Text = "0,";
                            for (int i = 0; i < nachkommaMax; i++)
                            {
                                tBox.Text += "0";
                            }
                            // Suche beenden
                            return;
                        }
                    }
                    // EAN Code nicht gefunden in Artikelliste
                    MessageBox.Show("Kein Artikel mit diesem EAN-Code!");
                    TextBoxLoeschen();
                }
            }
        }

        /// <summary>
        /// Saves the current count. If the inventory file has no line for this article and
        /// location, one record is appended. If it has one, the old and new values are added
        /// together and the file is rewritten with the merged line.
        /// </summary>
        private void btnSpeichern_Click(object sender, EventArgs e)
        {
            // noch kein Bestand eingegeben 
            if (textBoxArtBestand.Text == string.Empty)
            {
                // With no quantity, focus is aimed at the box that is currently locked, and its
                // GotFocus handler redirects it. Focus therefore lands on the article box before a
                // lookup and on the quantity box after one.
                if (ArtBestandGesperrt == false)
                {
                    textBoxArtNr.Focus();                    
                }
                else
                {
                    textBoxArtBestand.Focus();
                }
            }
            else
            {
                // Suche nach bereits erfassten Artikeln
                if (File.Exists(fileInventur)) 
                {
                    StreamReader strRead = new StreamReader(fileInventur);
                    string s;
                    while ((s = strRead.ReadLine()) != null)
                    {
                        // Inventory lines have the form article|location|quantity|grams|units with
                        // fixed widths 5, 2, 9, 5 and 2, so the location sits at characters 6–7.
                        // The search stops at the first matching line.
                        if ((s.Substring(0, 5).PadLeft(5, '0') == textBoxArtNr.Text.PadLeft(5, '0')) && (s.Substring(6, 2) == lager_nr))
                        {
                            ArtBereitsErfasst = true;
                            erfassterArtikel = s;
                            break;
                        }

                    }
                    strRead.Close();                    
                }

                if (ArtBereitsErfasst == false)
                {
                    // aus Artikel/Lager - Bestand Komma entfernen     
                    string Bestand = textBoxArtBestand.Text.PadLeft(vorkommaMax + 1 + nachkommaMax, '0');
                    // After padding, the quantity always has six integer places, so the comma is
                    // at index 6: "52,740" pads to "000052,740" and becomes "000052740", the
                    // quantity in thousandths.
                    Bestand = Bestand.Remove(vorkommaMax, 1);
                    // Formatieren in Datei schreiben
                    string s = textBoxArtNr.Text.PadLeft(5,'0') + "|" + lager_nr + "|" + Bestand + "|" +
                                textBoxGramm.Text.PadLeft(5,'0') + "|" + textBoxAnzahlEinheiten.Text.PadLeft(2,'0');
                    // öffne stream und anfügen
                    StreamWriter strWrite = new StreamWriter(fileInventur, true);
                    // For article 42 at location "01" with 250 grams and 3 units, the record is
                    // "00042|01|000052740|00250|03"; empty gram or unit boxes are written as all
                    // zeros.
                    strWrite.WriteLine(s);
                    strWrite.Close();                    
                    // The lock is set before TextBoxLoeschen runs, so that method's final focus on
                    // the article box is accepted instead of being redirected.
                    ArtBestandGesperrt = true;
                    // Felder reset
                    komma = false;
                    dezimalstelle = 1;
                    // OK Meldung als Bestätigung
                    textBoxOK.Text = "OK";
                    // Focusing textBoxOK triggers textBoxOK_GotFocus, which passes focus on to the
                    // article box because the lock is set; the 500 ms sleep blocks the UI thread
                    // while the OK text is set.
                    textBoxOK.Focus();
                    Thread.Sleep(500);
                    textBoxOK.Text = string.Empty;                    
                    TextBoxLoeschen();
                    // Button Bestandsrechner gesperrt
                    btnBestandsrechner.Enabled = false;
                }
                else 
                {
                    // erstelle Art-Nr-Menge Summe sodass doppelte Artikel nicht zu viel Menge erfassen
                    // Menge
                    string str = erfassterArtikel.Substring(9, 9);
                    str = str.TrimStart('0');
                    if (str == string.Empty)
                    {
                        str = "0";
                    }
                    // Both amounts become numbers in the box's unit: a stored "000052740" gives
                    // 52740 / 1000 = 52.74, and a box value of "1,500" loses its comma to give
                    // 1500 / 1000 = 1.5, so the sum is 54.24.
                    double AMg = Convert.ToDouble(str) / 1000;
                    double BMg = Convert.ToDouble(textBoxArtBestand.Text.Remove(textBoxArtBestand.Text.LastIndexOf(','), 1)) / 1000;
                    double MgSumme = AMg + BMg;

                    // Füllmenge in MG
                    string str_t = "999999999";
                    // The largest value the nine-digit field can hold, 999999.999.
                    double MgMax = Convert.ToDouble(str_t) / 1000;
                    // prüfen ob Summe < Dimension
                    if (MgSumme > MgMax)
                    {
                        // A sum that is too large is rejected, tBox is reset to "0,000" and
                        // nothing is written; the article stays loaded so another value can be
                        // entered.
                        MessageBox.Show("Gesamtmenge " + MgSumme + " größer " + MgMax);
                        tBox.Text = "0,";
                        for (int i = 0; i < nachkommaMax; i++)
                        {
                            tBox.Text += "0";
                        }
                    }
                    else
                    {
                        // Gramm
                        str = erfassterArtikel.Substring(19,5).TrimStart('0');
                        if (str == string.Empty)
                        {
                            str = "0";
                        }                        
                        // Stored grams are read from characters 19–23 and added to the gram box if
                        // it holds a value; the total must fit the five-digit field.
                        int AGr = Convert.ToInt32(str);
                        int GrSumme;
                        if (textBoxGramm.Text == string.Empty)
                        {
                            GrSumme = AGr;
                        }
                        else
                        {
                            GrSumme = AGr + Convert.ToInt32(textBoxGramm.Text);
                        }
                        
                        // falls Gramm > 99.999 nicht ändern
                        if (GrSumme > 99999)
                        {
                            // When the gram total is too large, only tBox is set to "0" and the
                            // file is left unchanged.
                            MessageBox.Show("Gesamt-Gramm " + GrSumme + " größer 99.999");
                            tBox.Text = "0";
                        }
                        else
                        {
                            // Anzahl Verpackungseinheiten
                            str = erfassterArtikel.Substring(25, 2).TrimStart('0');
                            if (str == string.Empty)
                            {
                                str = "0";
                            }
                            // Stored units from characters 25–26 are added in the same way, and
                            // the total must fit two digits.
                            int AAz = Convert.ToInt32(str);
                            int EhSumme;
                            if (textBoxAnzahlEinheiten.Text == string.Empty)
                            {
                                EhSumme = AAz;
                            }
                            else
                            {
                                EhSumme =AAz + Convert.ToInt32(textBoxAnzahlEinheiten.Text);
                            }
                            
                            // falls Anzahl EH > 99 nicht ändern
                            if (EhSumme > 99)
                            {
                                MessageBox.Show("Gesamt-Anzahl " + EhSumme + " größer 99");
                                tBox.Text = "0";
                            }
                            else
                            {
                                // listen Objekt deklarieren
                                List<string> liste = new List<string>();
                                // inventur.dat von vorne bis hinten reinlesen
                                StreamReader strRead = new StreamReader(fileInventur);
                                // solange was drinnen steht
                                while ((str = strRead.ReadLine()) != null)
                                {
                                    // prüfe ob str nicht der akt Artikel im akt Lager ist => str dann in Liste hinzufügen
                                    if ((str.Substring(0, 5) != textBoxArtNr.Text.PadLeft(5, '0')) || (str.Substring(6, 2) != lager_nr))
                                    {
                                        // Every line except the one for this article and location
                                        // is kept, so the merged record replaces the old one and
                                        // moves to the end of the file.
                                        liste.Add(str);
                                    }

                                }
                                strRead.Close();
                                // erstelle neue Zwischendatei
                                StreamWriter strWrite = new StreamWriter(fileInventur1, true);                                
                                // drin alle zeilen die nicht Artikel der erfassterArtikel sind
                                foreach (string theString in liste)
                                {
                                    strWrite.WriteLine(theString);
                                }                                
                                // reinschreiben die neu ermittelten Sachen (Summen)
                                // Bestand Summe                                
                                string sBestand = Convert.ToString(MgSumme * 1000);
                                // MgSumme * 1000 turns the sum back into thousandths: 54.24
                                // becomes "54240" and then "000054240".
                                sBestand = sBestand.PadLeft(9, '0');
                                // Gramm Summe                                
                                string sGramm = Convert.ToString(GrSumme);
                                sGramm = sGramm.PadLeft(5, '0');
                                // Anzahl Einheiten Summe
                                string sAnzEh = Convert.ToString(EhSumme);
                                sAnzEh = sAnzEh.PadLeft(2, '0');
                                string sLast = textBoxArtNr.Text.PadLeft(5,'0') + "|" + lager_nr + "|" + sBestand + "|" + sGramm + "|" + sAnzEh;

                                // in Zwischendatei speichern
                                strWrite.WriteLine(sLast);
                                strWrite.Close();
                                // Zwischendatei übernehmen
                                File.Copy(fileInventur1, fileInventur, true);
                                File.Delete(fileInventur1);

                                // Felder reset
                                ArtBestandGesperrt = true;
                                // ArtBereitsErfasst must be cleared here because the file search
                                // only ever sets it to true; if it stayed true, the next save
                                // would merge into this erfassterArtikel.
                                ArtBereitsErfasst = false;
                                erfassterArtikel = string.Empty;
                                komma = false;
                                dezimalstelle = 1;
                                // OK Meldung als Bestätigung
                                textBoxOK.Text = "OK";
                                textBoxOK.Focus();
                                Thread.Sleep(500);
                                textBoxOK.Text = string.Empty;                                
                                TextBoxLoeschen();
                                // Button Bestandsrechner gesperrt
                                btnBestandsrechner.Enabled = false;
                            }
                        }                        
                    }
                }
            }
        }

        /// <summary>
        /// Empties every entry box and then focuses the article box. With the lock set, focus stays
        /// there; with it cleared, textBoxArtNr_GotFocus would move focus to the quantity box.
        /// </summary>
        private void TextBoxLoeschen()
        {
            textBoxArtNr.Text = string.Empty;
            textBoxEAN_Code.Text = string.Empty;
            textBoxArtBez.Text = string.Empty;
            textBoxArtME.Text = string.Empty;
            textBoxArtMG.Text = string.Empty;
            textBoxArtBestand.Text = string.Empty;
            textBoxGramm.Text = string.Empty;
            textBoxAnzahlEinheiten.Text = string.Empty;
            textBoxArtNr.Focus();
        }

        /// <summary>
        /// Attached to the EAN, description, unit and M/G boxes so they cannot keep focus; they
        /// only display lookup results.
        /// </summary>
        private void TextBoxArtNr_Focus(object sender, EventArgs e)
        {
            textBoxArtNr.Focus();
        }

        /// <summary>
        /// Discards the current entry without touching the inventory file and returns input to the
        /// article box.
        /// </summary>
        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            // Felder reset
            ArtBestandGesperrt = true;
            ArtBereitsErfasst = false;
            // Button Bestandsrechner gesperrt
            btnBestandsrechner.Enabled = false;
            // Felder reset
            komma = false;
            dezimalstelle = 1;
            // Ressetbutton
            TextBoxLoeschen();
        }

        private void btnZurueck_Click(object sender, EventArgs e)
        {
            Close();
        }
        
        private void Form1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Up)
            {

            }
            if (e.KeyCode == System.Windows.Forms.Keys.Down)
            {

            }
            if (e.KeyCode == System.Windows.Forms.Keys.Left)
            {
                
            }
            if (e.KeyCode == System.Windows.Forms.Keys.Right)
            {

            }
            if (e.KeyCode == System.Windows.Forms.Keys.Enter)
            {

            }
        }

        /// <summary>
        /// Passes focus on to whichever box the lock currently allows, so the OK indicator never
        /// keeps focus.
        /// </summary>
        private void textBoxOK_GotFocus(object sender, EventArgs e)
        {
            if (ArtBestandGesperrt == true)
            {
                textBoxArtNr.Focus();
            }
            else
            {
                textBoxArtBestand.Focus();
            }
        }       
        
        /// <summary>
        /// Opens the Bestandsrechner dialog modally with the article description; teilmenge is
        /// checked only after the dialog closes.
        /// </summary>
        private void btnBestandsrechner_Click(object sender, EventArgs e)
        {
            // Artikelbezeichnung
            string ArtBez = textBoxArtBez.Text;            
            // neues Fenster öffnen
            Bestandsrechner br = new Bestandsrechner(ArtBez);
            br.ShowDialog();
            // falls nichts zurückgegeben wird, bleibt der alte Bestand
            if ((teilmenge != "0,000") && (teilmenge != string.Empty) && (teilmenge != null))
            {
                textBoxArtBestand.Text = teilmenge;
            }
            // Resetting to the template means a value from this call is not taken over when the
            // dialog is opened the next time.
            teilmenge = "0,";
            for (int i = 0; i < nachkommaMax; i++)
                teilmenge+= "0";

        }
        #endregion UI-Manager

        #region Miscellaneous Events

        /// <summary>
        /// Attached to the quantity, gram and unit boxes: marking every key press as handled blocks
        /// typed characters, so these boxes change only through the keypad, scans and code.
        /// </summary>
        private void textBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            // keine Tastatureingabe zulassen
            e.Handled = true;
            return;
        }

        #endregion Miscellaneous Events      

        #region termReader
        
        /// <summary>
        /// Runs TermReader whenever the form closes, including through btnZurueck_Click and the
        /// incompatible-read path in StartRead.
        /// </summary>
        private void Form1_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            TermReader();
        }

        /// <summary>
        /// Disables the reader before disposing it, and disposes it before the data buffer. Each
        /// step reports its own failure in a message box, and both references are set to null even
        /// after an exception.
        /// </summary>
        private void TermReader()
        {
            // Deallocate the SDK objects - ORDER IS IMPORTANT!!!
            if (MyReader != null)
            {
                try
                {
                    MyReader.Actions.Disable();
                    MyReader.Dispose();
                }
                catch (OperationFailureException ex)
                {
                    MessageBox.Show("TermReader\nOperation Failure\n" + ex.Message + "\nResult = " +
                    (Results)ex.Result);
                }
                catch (InvalidRequestException ex)
                {
                    MessageBox.Show("TermReader\nInvalid Request\n" + ex.Message);
                }
                catch (InvalidIndexerException ex)
                {
                    MessageBox.Show("TermReader\nInvalid Indexer\n" + ex.Message);
                }
                MyReader = null;
            }
            if (MyReaderData != null)
            {
                try
                {
                    MyReaderData.Dispose();
                }
                catch (OperationFailureException ex)
                {
                    MessageBox.Show("TermReader\nOperation Failure\n" + ex.Message + "\nResult = " +
                    (Results)ex.Result);
                }
                catch (InvalidRequestException ex)
                {
                    MessageBox.Show("TermReader\nInvalid Request\n" + ex.Message);
                }
                catch (InvalidIndexerException ex)
                {
                    MessageBox.Show("TermReader\nInvalid Indexer\n" + ex.Message);
                }
                MyReaderData = null;
            }
        }

        #endregion termReader

        #region neue frames

        /// <summary>
        /// Releases the designer's components before the form's own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout and wires the handlers the logic depends on: every keypad button to
        /// btnZiffer_Click, Enter on the article box to EnterTaste, the GotFocus redirections and
        /// the key-press blocking. KeyPreview lets the form see keys before the focused control
        /// does.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.labelLager = new System.Windows.Forms.Label();
            this.labelArtNr = new System.Windows.Forms.Label();
            this.textBoxArtNr = new System.Windows.Forms.TextBox();
            this.textBoxEAN_Code = new System.Windows.Forms.TextBox();
            this.labelEAN_Code = new System.Windows.Forms.Label();
            this.labelArtBez = new System.Windows.Forms.Label();
            this.textBoxArtBez = new System.Windows.Forms.TextBox();
            this.labelArtME = new System.Windows.Forms.Label();
            this.labelArtMG = new System.Windows.Forms.Label();
            this.labelArtBestand = new System.Windows.Forms.Label();
            this.textBoxArtME = new System.Windows.Forms.TextBox();
            this.textBoxArtMG = new System.Windows.Forms.TextBox();
            this.textBoxArtBestand = new System.Windows.Forms.TextBox();
            this.btnZiffer1 = new System.Windows.Forms.Button();
            this.btnZiffer2 = new System.Windows.Forms.Button();
            this.btnZiffer3 = new System.Windows.Forms.Button();
            this.btnZiffer4 = new System.Windows.Forms.Button();
            this.btnZiffer5 = new System.Windows.Forms.Button();
            this.btnZiffer6 = new System.Windows.Forms.Button();
            this.btnZiffer7 = new System.Windows.Forms.Button();
            this.btnZiffer8 = new System.Windows.Forms.Button();
            this.btnZiffer9 = new System.Windows.Forms.Button();
            this.btnKomma = new System.Windows.Forms.Button();
            this.btnZiffer0 = new System.Windows.Forms.Button();
            this.btnClear = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnSpeichern = new System.Windows.Forms.Button();
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnZurueck = new System.Windows.Forms.Button();
            this.textBoxOK = new System.Windows.Forms.TextBox();
            this.btnBestandsrechner = new System.Windows.Forms.Button();
            this.textBoxGramm = new System.Windows.Forms.TextBox();
            this.labelGramm = new System.Windows.Forms.Label();
            this.textBoxAnzahlEinheiten = new System.Windows.Forms.TextBox();
            this.labelAnzahlEinheiten = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // labelLager
            // 
            this.labelLager.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.labelLager.ForeColor = System.Drawing.Color.Red;
            this.labelLager.Location = new System.Drawing.Point(7, 0);
            this.labelLager.Name = "labelLager";
            this.labelLager.Size = new System.Drawing.Size(226, 21);
            this.labelLager.Text = "Lager";
            // 
            // labelArtNr
            // 
            this.labelArtNr.Location = new System.Drawing.Point(9, 20);
            this.labelArtNr.Name = "labelArtNr";
            this.labelArtNr.Size = new System.Drawing.Size(60, 21);
            this.labelArtNr.Text = "Art.-Nr.";
            // 
            // textBoxArtNr
            // 
            this.textBoxArtNr.Location = new System.Drawing.Point(9, 37);
            this.textBoxArtNr.Name = "textBoxArtNr";
            this.textBoxArtNr.Size = new System.Drawing.Size(99, 21);
            this.textBoxArtNr.TabIndex = 2;
            this.textBoxArtNr.GotFocus += new System.EventHandler(this.textBoxArtNr_GotFocus);
            this.textBoxArtNr.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EnterTaste);
            // 
            // textBoxEAN_Code
            // 
            this.textBoxEAN_Code.Location = new System.Drawing.Point(114, 37);
            this.textBoxEAN_Code.Name = "textBoxEAN_Code";
            this.textBoxEAN_Code.Size = new System.Drawing.Size(118, 21);
            this.textBoxEAN_Code.TabIndex = 3;
            this.textBoxEAN_Code.GotFocus += new System.EventHandler(this.TextBoxArtNr_Focus);
            // 
            // labelEAN_Code
            // 
            this.labelEAN_Code.Location = new System.Drawing.Point(114, 20);
            this.labelEAN_Code.Name = "labelEAN_Code";
            this.labelEAN_Code.Size = new System.Drawing.Size(82, 13);
            this.labelEAN_Code.Text = "EAN_Code";
            // 
            // labelArtBez
            // 
            this.labelArtBez.Location = new System.Drawing.Point(9, 65);
            this.labelArtBez.Name = "labelArtBez";
            this.labelArtBez.Size = new System.Drawing.Size(85, 23);
            this.labelArtBez.Text = "Bezeichnung";
            // 
            // textBoxArtBez
            // 
            this.textBoxArtBez.Location = new System.Drawing.Point(86, 63);
            this.textBoxArtBez.Name = "textBoxArtBez";
            this.textBoxArtBez.Size = new System.Drawing.Size(146, 21);
            this.textBoxArtBez.TabIndex = 6;
            this.textBoxArtBez.GotFocus += new System.EventHandler(this.TextBoxArtNr_Focus);
            // 
            // labelArtME
            // 
            this.labelArtME.Location = new System.Drawing.Point(40, 87);
            this.labelArtME.Name = "labelArtME";
            this.labelArtME.Size = new System.Drawing.Size(33, 21);
            this.labelArtME.Text = "ME";
            // 
            // labelArtMG
            // 
            this.labelArtMG.Location = new System.Drawing.Point(9, 87);
            this.labelArtMG.Name = "labelArtMG";
            this.labelArtMG.Size = new System.Drawing.Size(30, 21);
            this.labelArtMG.Text = "M/G";
            // 
            // labelArtBestand
            // 
            this.labelArtBestand.Location = new System.Drawing.Point(103, 87);
            this.labelArtBestand.Name = "labelArtBestand";
            this.labelArtBestand.Size = new System.Drawing.Size(60, 21);
            this.labelArtBestand.Text = "Bestand";
            // 
            // textBoxArtME
            // 
            this.textBoxArtME.Location = new System.Drawing.Point(40, 105);
            this.textBoxArtME.Name = "textBoxArtME";
            this.textBoxArtME.Size = new System.Drawing.Size(57, 21);
            this.textBoxArtME.TabIndex = 13;
            this.textBoxArtME.GotFocus += new System.EventHandler(this.TextBoxArtNr_Focus);
            // 
            // textBoxArtMG
            // 
            this.textBoxArtMG.Location = new System.Drawing.Point(9, 105);
            this.textBoxArtMG.Name = "textBoxArtMG";
            this.textBoxArtMG.Size = new System.Drawing.Size(25, 21);
            this.textBoxArtMG.TabIndex = 21;
            this.textBoxArtMG.GotFocus += new System.EventHandler(this.TextBoxArtNr_Focus);
            // 
            // textBoxArtBestand
            // 
            this.textBoxArtBestand.Location = new System.Drawing.Point(103, 105);
            this.textBoxArtBestand.Name = "textBoxArtBestand";
            this.textBoxArtBestand.Size = new System.Drawing.Size(77, 21);
            this.textBoxArtBestand.TabIndex = 29;
            this.textBoxArtBestand.GotFocus += new System.EventHandler(this.textBoxArtBestand_GotFocus);
            this.textBoxArtBestand.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // btnZiffer1
            // 
            this.btnZiffer1.Location = new System.Drawing.Point(58, 128);
            this.btnZiffer1.Name = "btnZiffer1";
            this.btnZiffer1.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer1.TabIndex = 37;
            this.btnZiffer1.Text = "1";
            this.btnZiffer1.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer2
            // 
            this.btnZiffer2.Location = new System.Drawing.Point(86, 128);
            this.btnZiffer2.Name = "btnZiffer2";
            this.btnZiffer2.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer2.TabIndex = 38;
            this.btnZiffer2.Text = "2";
            this.btnZiffer2.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer3
            // 
            this.btnZiffer3.Location = new System.Drawing.Point(114, 128);
            this.btnZiffer3.Name = "btnZiffer3";
            this.btnZiffer3.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer3.TabIndex = 39;
            this.btnZiffer3.Text = "3";
            this.btnZiffer3.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer4
            // 
            this.btnZiffer4.Location = new System.Drawing.Point(58, 156);
            this.btnZiffer4.Name = "btnZiffer4";
            this.btnZiffer4.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer4.TabIndex = 40;
            this.btnZiffer4.Text = "4";
            this.btnZiffer4.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer5
            // 
            this.btnZiffer5.Location = new System.Drawing.Point(86, 156);
            this.btnZiffer5.Name = "btnZiffer5";
            this.btnZiffer5.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer5.TabIndex = 41;
            this.btnZiffer5.Text = "5";
            this.btnZiffer5.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer6
            // 
            this.btnZiffer6.Location = new System.Drawing.Point(114, 156);
            this.btnZiffer6.Name = "btnZiffer6";
            this.btnZiffer6.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer6.TabIndex = 42;
            this.btnZiffer6.Text = "6";
            this.btnZiffer6.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer7
            // 
            this.btnZiffer7.Location = new System.Drawing.Point(58, 184);
            this.btnZiffer7.Name = "btnZiffer7";
            this.btnZiffer7.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer7.TabIndex = 43;
            this.btnZiffer7.Text = "7";
            this.btnZiffer7.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer8
            // 
            this.btnZiffer8.Location = new System.Drawing.Point(86, 184);
            this.btnZiffer8.Name = "btnZiffer8";
            this.btnZiffer8.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer8.TabIndex = 44;
            this.btnZiffer8.Text = "8";
            this.btnZiffer8.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer9
            // 
            this.btnZiffer9.Location = new System.Drawing.Point(114, 184);
            this.btnZiffer9.Name = "btnZiffer9";
            this.btnZiffer9.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer9.TabIndex = 45;
            this.btnZiffer9.Text = "9";
            this.btnZiffer9.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnKomma
            // 
            this.btnKomma.Location = new System.Drawing.Point(58, 212);
            this.btnKomma.Name = "btnKomma";
            this.btnKomma.Size = new System.Drawing.Size(25, 25);
            this.btnKomma.TabIndex = 46;
            this.btnKomma.Text = ",";
            this.btnKomma.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer0
            // 
            this.btnZiffer0.Location = new System.Drawing.Point(86, 212);
            this.btnZiffer0.Name = "btnZiffer0";
            this.btnZiffer0.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer0.TabIndex = 47;
            this.btnZiffer0.Text = "0";
            this.btnZiffer0.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnClear
            // 
            this.btnClear.Location = new System.Drawing.Point(114, 212);
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new System.Drawing.Size(25, 25);
            this.btnClear.TabIndex = 48;
            this.btnClear.Text = "C";
            this.btnClear.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(58, 240);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(81, 25);
            this.btnOK.TabIndex = 49;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnSpeichern
            // 
            this.btnSpeichern.Location = new System.Drawing.Point(155, 156);
            this.btnSpeichern.Name = "btnSpeichern";
            this.btnSpeichern.Size = new System.Drawing.Size(77, 25);
            this.btnSpeichern.TabIndex = 50;
            this.btnSpeichern.Text = "Speichern";
            this.btnSpeichern.Click += new System.EventHandler(this.btnSpeichern_Click);
            // 
            // btnAbbrechen
            // 
            this.btnAbbrechen.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
            this.btnAbbrechen.Location = new System.Drawing.Point(155, 212);
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.Size = new System.Drawing.Size(78, 25);
            this.btnAbbrechen.TabIndex = 51;
            this.btnAbbrechen.Text = "Abbrechen";
            this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            // 
            // btnZurueck
            // 
            this.btnZurueck.Location = new System.Drawing.Point(155, 240);
            this.btnZurueck.Name = "btnZurueck";
            this.btnZurueck.Size = new System.Drawing.Size(78, 25);
            this.btnZurueck.TabIndex = 52;
            this.btnZurueck.Text = "Zurück";
            this.btnZurueck.Click += new System.EventHandler(this.btnZurueck_Click);
            // 
            // textBoxOK
            // 
            this.textBoxOK.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxOK.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.textBoxOK.ForeColor = System.Drawing.Color.LimeGreen;
            this.textBoxOK.Location = new System.Drawing.Point(201, 5);
            this.textBoxOK.Name = "textBoxOK";
            this.textBoxOK.Size = new System.Drawing.Size(31, 26);
            this.textBoxOK.TabIndex = 60;
            this.textBoxOK.GotFocus += new System.EventHandler(this.textBoxOK_GotFocus);
            // 
            // btnBestandsrechner
            // 
            this.btnBestandsrechner.Font = new System.Drawing.Font("Tahoma", 7F, System.Drawing.FontStyle.Regular);
            this.btnBestandsrechner.Location = new System.Drawing.Point(155, 184);
            this.btnBestandsrechner.Name = "btnBestandsrechner";
            this.btnBestandsrechner.Size = new System.Drawing.Size(77, 25);
            this.btnBestandsrechner.TabIndex = 68;
            this.btnBestandsrechner.Text = "Bestandsrechner";
            this.btnBestandsrechner.Click += new System.EventHandler(this.btnBestandsrechner_Click);
            // 
            // textBoxGramm
            // 
            this.textBoxGramm.Location = new System.Drawing.Point(186, 105);
            this.textBoxGramm.Name = "textBoxGramm";
            this.textBoxGramm.Size = new System.Drawing.Size(47, 21);
            this.textBoxGramm.TabIndex = 76;
            this.textBoxGramm.GotFocus += new System.EventHandler(this.textBoxGramm_GotFocus);
            this.textBoxGramm.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // labelGramm
            // 
            this.labelGramm.Location = new System.Drawing.Point(186, 87);
            this.labelGramm.Name = "labelGramm";
            this.labelGramm.Size = new System.Drawing.Size(46, 15);
            this.labelGramm.Text = "Gramm";
            // 
            // textBoxAnzahlEinheiten
            // 
            this.textBoxAnzahlEinheiten.Location = new System.Drawing.Point(201, 129);
            this.textBoxAnzahlEinheiten.Name = "textBoxAnzahlEinheiten";
            this.textBoxAnzahlEinheiten.Size = new System.Drawing.Size(32, 21);
            this.textBoxAnzahlEinheiten.TabIndex = 84;
            this.textBoxAnzahlEinheiten.GotFocus += new System.EventHandler(this.textBoxAnzahlEinheiten_GotFocus);
            this.textBoxAnzahlEinheiten.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // labelAnzahlEinheiten
            // 
            this.labelAnzahlEinheiten.Location = new System.Drawing.Point(152, 132);
            this.labelAnzahlEinheiten.Name = "labelAnzahlEinheiten";
            this.labelAnzahlEinheiten.Size = new System.Drawing.Size(48, 15);
            this.labelAnzahlEinheiten.Text = "Anz. EH";
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.labelAnzahlEinheiten);
            this.Controls.Add(this.textBoxAnzahlEinheiten);
            this.Controls.Add(this.labelGramm);
            this.Controls.Add(this.textBoxGramm);
            this.Controls.Add(this.btnBestandsrechner);
            this.Controls.Add(this.textBoxOK);
            this.Controls.Add(this.btnZurueck);
            this.Controls.Add(this.btnAbbrechen);
            this.Controls.Add(this.btnSpeichern);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnZiffer0);
            this.Controls.Add(this.btnKomma);
            this.Controls.Add(this.btnZiffer9);
            this.Controls.Add(this.btnZiffer8);
            this.Controls.Add(this.btnZiffer7);
            this.Controls.Add(this.btnZiffer6);
            this.Controls.Add(this.btnZiffer5);
            this.Controls.Add(this.btnZiffer4);
            this.Controls.Add(this.btnZiffer3);
            this.Controls.Add(this.btnZiffer2);
            this.Controls.Add(this.btnZiffer1);
            this.Controls.Add(this.textBoxArtBestand);
            this.Controls.Add(this.textBoxArtMG);
            this.Controls.Add(this.textBoxArtME);
            this.Controls.Add(this.labelArtBestand);
            this.Controls.Add(this.labelArtMG);
            this.Controls.Add(this.labelArtME);
            this.Controls.Add(this.textBoxArtBez);
            this.Controls.Add(this.labelArtBez);
            this.Controls.Add(this.labelEAN_Code);
            this.Controls.Add(this.textBoxEAN_Code);
            this.Controls.Add(this.textBoxArtNr);
            this.Controls.Add(this.labelArtNr);
            this.Controls.Add(this.labelLager);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Menu = this.mainMenu1;
            this.Name = "Form1";
            this.Text = "GARVOVAN 3000 - Mobile Inventur";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.Form1_Closing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Form1_KeyDown);
            this.ResumeLayout(false);

        }

        #endregion neue frames
    }
}
