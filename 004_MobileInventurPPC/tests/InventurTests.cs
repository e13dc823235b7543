/*
 * Drives the stock count forms on one shared STA thread that runs queued actions in order. Each
 * test copies the example data into Dir, then queues a Master run through Run; its script runs
 * once Master shows. Modal dialogs block the script, so the handlers that answer them are
 * registered beforehand as polling timers that find the next matching open form. The first
 * exception from any script or handler is kept in failure and rethrown on the test thread.
 * Barcodes reach the program only through the Scans queue, which backs console input.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using MobileInventurPPC;
using Symbol.Barcode;
using Xunit;

// Drives the stock count program as a user does: Master started as Main starts it, buttons pressed,
// Enter typed, barcodes scanned through the scanner stand-in, on a copy of the part's example data.
public class InventurTests
{
    /// <summary>
    /// The trailing separator lets file names be appended with a plain +; the Guid keeps folders of
    /// parallel processes apart.
    /// </summary>
    static readonly string Dir = Path.Combine(Path.GetTempPath(), "inventur-" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
    /// <summary>
    /// Filled by tests and drained by ScanInput; an empty queue blocks the reader rather than
    /// ending input.
    /// </summary>
    static readonly BlockingCollection<string> Scans = new BlockingCollection<string>();
    /// <summary>
    /// Actions run one after another on the UI thread, so a run that never finishes blocks every
    /// later run.
    /// </summary>
    static readonly BlockingCollection<Action> Ui = new BlockingCollection<Action>();
    /// <summary>
    /// Reset by Run and set only while still null, so it holds the first error of the current run.
    /// </summary>
    static Exception failure;
    /// <summary>
    /// Forms that OnDialog handled in the current run, disposed and cleared once Master's loop
    /// ends.
    /// </summary>
    static readonly System.Collections.Generic.List<Form> Dialogs = new System.Collections.Generic.List<Form>();

    // The scanner stand-in reads its barcodes from standard input.
    class ScanInput : TextReader
    {
        /// <summary>
        /// Take blocks the reading thread until a test adds a barcode, so the program waits for a
        /// scan instead of seeing end of input.
        /// </summary>
        public override string ReadLine() { return Scans.Take(); }
    }

    /// <summary>
    /// Runs once before the first test uses the class, so the folder variable and console input are
    /// set before any Master is created.
    /// </summary>
    static InventurTests()
    {
        // The file assertions on Dir only hold because the program reads and writes its data in
        // this folder.
        Environment.SetEnvironmentVariable("INVENTUR_PFAD", Dir);
        Console.SetIn(new ScanInput());
        // A background thread does not keep the test process alive, and GetConsumingEnumerable
        // waits between runs instead of ending.
        var ui = new Thread(() => { foreach (Action a in Ui.GetConsumingEnumerable()) a(); }) { IsBackground = true };
        // Must be set before Start; Windows Forms expects a single-threaded apartment.
        ui.SetApartmentState(ApartmentState.STA);
        ui.Start();
    }

    /// <summary>
    /// Runs before each test on the shared Dir. Old files are deleted first because File.Copy
    /// without overwrite throws on an existing file, and each test needs unchanged example data.
    /// </summary>
    public InventurTests()
    {
        Directory.CreateDirectory(Dir);
        foreach (string f in Directory.GetFiles(Dir)) File.Delete(f);
        string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../data");
        foreach (string f in Directory.GetFiles(data)) File.Copy(f, Dir + Path.GetFileName(f));
    }

    // Runs the script once Master shows, in Master's message loop. Every test uses one UI thread,
    // as Mono's WindowsFormsSynchronizationContext (the scanner's way back) serves the first one.
    static void Run(Action<Master> script)
    {
        // Cleared before queuing so an error from an earlier run cannot fail this one.
        failure = null;
        var done = new ManualResetEventSlim();
        Ui.Add(() =>
        {
            var m = new Master();
            // The script runs inside Master's message loop, so dialog timers and scan results are
            // pumped. Try catches its errors so that Close always runs and Application.Run
            // returns.
            m.Shown += delegate { Try(() => script(m)); m.Close(); };
            Application.Run(m);
            // Closed dialogs are disposed here, not left to finalizers at the end of the run.
            foreach (Form f in Dialogs) f.Dispose();
            Dialogs.Clear();
            done.Set();
        });
        // Waits at most 60 seconds; on timeout the UI thread may still be stuck, and later runs
        // queue behind it.
        Assert.True(done.Wait(60000), "the program hangs");
        if (failure != null) throw new Exception("script failed", failure);
    }

    static void Try(Action a)
    {
        // Catching here keeps a failed assertion from escaping the message loop; only the first
        // error is recorded.
        try { a(); } catch (Exception e) { if (failure == null) failure = e; }
    }

    // Runs act on the next dialog of type T once it is shown (it is then opened modally).
    static void OnDialog<T>(Action<T> act, Func<T, bool> which = null) where T : Form
    {
        // The timer ticks on the UI thread, and a modal dialog's own loop pumps those ticks, so
        // the handler runs while the dialog is open.
        var timer = new System.Windows.Forms.Timer { Interval = 30 };
        timer.Tick += delegate
        {
            // Takes the most recently opened visible form of type T that passes the filter; until
            // one exists the tick does nothing.
            T f = Application.OpenForms.OfType<T>().LastOrDefault(x => x.Visible && (which == null || which(x)));
            if (f == null) return;
            // Disposing the timer first makes the handler run at most once.
            timer.Dispose();
            Dialogs.Add(f);
            Try(() => act(f));
            // Closes the dialog if act left it open, so the blocked ShowDialog returns and the
            // script continues.
            if (!f.IsDisposed && f.Visible) f.Close();
        };
        timer.Start();
    }

    // Answers the next message box and hands back its text.
    static Func<string> OnMessage()
    {
        string text = null;
        // The message box is matched by its type name and its text is read from a private field by
        // reflection. The returned function gives null until the box has been handled.
        OnDialog<Form>(f => text = (string)Field<object>(f, "msgbox_text"), f => f.GetType().Name == "MessageBoxForm");
        return () => text;
    }

    static T Field<T>(object o, string name)
    {
        // Walks the base types because GetField does not return private fields declared in a base
        // class; throws when no type declares the name.
        for (Type t = o.GetType(); t != null; t = t.BaseType)
        {
            FieldInfo fi = t.GetField(name, BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public);
            if (fi != null) return (T)fi.GetValue(o);
        }
        throw new MissingFieldException(o.GetType().Name, name);
    }

    static void Click(Form f, string button) { Field<Button>(f, button).PerformClick(); }
    static string Text(Form f, string box) { return Field<TextBox>(f, box).Text; }

    // Presses the keypad buttons labelled with these characters.
    static void Keys(Form f, string keys)
    {
        // Single throws unless exactly one direct child button has the label, so keypad labels
        // must be unique on the form.
        foreach (char c in keys)
            f.Controls.OfType<Button>().Single(b => b.Text == c.ToString()).PerformClick();
    }

    /// <summary>
    /// The focused box is the one the keypad writes into, as the gram and unit checks show.
    /// </summary>
    static void Tap(Form f, string box) { Field<TextBox>(f, box).Focus(); }

    // Mono raises Activated only when a window manager activates the window (on Windows it comes
    // back by itself when a dialog closes); this does what the window manager does.
    static void Activate(Form f)
    {
        // OnActivated is protected, so reflection is the only way to raise Activated from outside.
        typeof(Form).GetMethod("OnActivated", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(f, new object[] { EventArgs.Empty });
    }

    static void LoggedIn(Master m)
    {
        // Puts the stored code straight into the entered code and reactivates Master, which skips
        // the password dialog; the login test shows activation is what enables btnOK.
        Master.passwort_eingabe = File.ReadAllText(Dir + "invPocketPCPasswort.txt");
        Activate(m);
    }

    // Opens the count screen for the chosen warehouse and runs act in it.
    static void Count(Master m, Action<Form1> act)
    {
        // The handler is set up before the click because btnOK opens Form1 modally; btnZurueck
        // then closes it and returns to Master.
        OnDialog<Form1>(f => { act(f); Click(f, "btnZurueck"); });
        Click(m, "btnOK");
    }

    static void LookUp(Form1 f, string artNr)
    {
        Keys(f, artNr);
        Click(f, "btnOK");
    }

    [Fact]
    public void Login_refuses_a_wrong_code_and_opens_counting_with_the_right_one()
    {
        Run(m =>
        {
            Func<string> message = null;
            string typed = null;
            Assert.False(Field<Button>(m, "btnOK").Enabled);
            // The message handler is armed inside the dialog, just before the OK that raises the
            // box.
            OnDialog<FormPasswort>(p => { Keys(p, "9999"); message = OnMessage(); Click(p, "btnOK"); });
            Click(m, "btnPasswort");
            Activate(m);
            Assert.Equal("Falsches Passwort!", message());
            Assert.False(Field<Button>(m, "btnOK").Enabled);

            // C clears the box and only four digits are taken: "C12345" leaves "1234".
            OnDialog<FormPasswort>(p => { Keys(p, "C12345"); typed = Text(p, "textBoxPasswort"); Click(p, "btnOK"); });
            Click(m, "btnPasswort");
            Activate(m);
            Assert.Equal("1234", typed);
            Assert.True(Field<Button>(m, "btnOK").Enabled);
            Assert.True(Field<MenuItem>(m, "menuItem1").Enabled);
        });
    }

    [Fact]
    public void Counts_an_article_found_by_number_with_the_keypad_limits_then_goes_back_and_quits()
    {
        Form1 screen = null;
        Master master = null;
        Run(m =>
        {
            master = m;
            LoggedIn(m);
            // Index 1 is the second warehouse line, "02 Kühlhaus".
            Field<ComboBox>(m, "comboBoxLager").SelectedIndex = 1;
            Count(m, f =>
            {
                screen = f;
                Assert.Equal("02 Kühlhaus", Field<Label>(f, "labelLager").Text);
                Func<string> message = OnMessage();
                LookUp(f, "99");
                Assert.Equal("Artikel nicht gefunden!", message());
                Assert.Equal("", Text(f, "textBoxArtNr"));

                LookUp(f, "2");
                Assert.Equal("Kaffee Bohnen 1kg   ", Text(f, "textBoxArtBez"));
                Assert.Equal("Kg  ", Text(f, "textBoxArtME"));
                Assert.Equal("G", Text(f, "textBoxArtMG"));
                Assert.Equal("4001234000107", Text(f, "textBoxEAN_Code"));
                Assert.Equal("0,000", Text(f, "textBoxArtBestand"));
                // At most six whole digits and three decimals are kept: "1234567,9876" becomes
                // "123456,987"; after C, "5" shows as "5,000".
                Keys(f, "1234567,9876");
                Assert.Equal("123456,987", Text(f, "textBoxArtBestand"));
                Keys(f, "C5");
                Assert.Equal("5,000", Text(f, "textBoxArtBestand"));
                Tap(f, "textBoxGramm");
                // The gram box keeps five digits and, below, the unit box keeps two.
                Keys(f, "1234567");
                Assert.Equal("12345", Text(f, "textBoxGramm"));
                Tap(f, "textBoxAnzahlEinheiten");
                Keys(f, "123");
                Assert.Equal("12", Text(f, "textBoxAnzahlEinheiten"));
            });
            // Back hides the screen and releases the scanner reader; btnBeenden then disposes
            // Master.
            Assert.False(screen.Visible);
            Assert.Null(Field<Reader>(screen, "MyReader"));
            Click(m, "btnBeenden");
        });
        Assert.True(master.IsDisposed);
    }

    [Fact]
    public void Finds_an_article_by_a_typed_or_scanned_EAN_and_refuses_an_unknown_one()
    {
        Run(m =>
        {
            LoggedIn(m);
            Count(m, f =>
            {
                var artNr = Field<TextBox>(f, "textBoxArtNr");
                artNr.Text = "4001234000022";
                // OnKeyDown is protected; Enter on a typed EAN replaces it with the article number
                // "00001".
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(artNr, new object[] { new KeyEventArgs(System.Windows.Forms.Keys.Enter) });
                Assert.Equal("00001", artNr.Text);
                Assert.Equal("Pils 0,5l Flasche   ", Text(f, "textBoxArtBez"));
                Click(f, "btnAbbrechen");

                // The scan result arrives on the UI thread, so the loop pumps messages for up to 5
                // seconds until the description fills.
                Scans.Add("40170725");
                var clock = Stopwatch.StartNew();
                while (Text(f, "textBoxArtBez") == "" && clock.ElapsedMilliseconds < 5000) Application.DoEvents();
                Assert.Equal("00015", artNr.Text);
                Assert.Equal("Weißwein 0,75l      ", Text(f, "textBoxArtBez"));
                Assert.Equal("40170725", Text(f, "textBoxEAN_Code"));
                Click(f, "btnAbbrechen");

                Func<string> message = OnMessage();
                Scans.Add("4009999999999");
                clock.Restart();
                while (message() == null && clock.ElapsedMilliseconds < 5000) Application.DoEvents();
                Assert.Equal("Kein Artikel mit diesem EAN-Code!", message());
            });
        });
    }

    [Fact]
    public void Saves_a_new_line_and_adds_a_second_count_of_the_same_article_to_it()
    {
        Run(m =>
        {
            LoggedIn(m);
            Count(m, f =>
            {
                LookUp(f, "1");
                Keys(f, "1");
                Click(f, "btnSpeichern");
                LookUp(f, "2");
                Keys(f, "2,5");
                Tap(f, "textBoxGramm");
                Keys(f, "250");
                Tap(f, "textBoxAnzahlEinheiten");
                Keys(f, "3");
                Click(f, "btnSpeichern");
                // Each line is article|warehouse|quantity in thousandths|grams|units: 2,5 gives
                // 000002500, 250 gives 00250, 3 gives 03.
                Assert.Equal(new[] { "00001|01|000001000|00000|00", "00002|01|000002500|00250|03" }, File.ReadAllLines(Dir + "invPocketPCInventur.txt"));
                Assert.Equal("", Text(f, "textBoxArtNr"));

                LookUp(f, "2");
                Keys(f, "1,25");
                Tap(f, "textBoxGramm");
                Keys(f, "50");
                Tap(f, "textBoxAnzahlEinheiten");
                Keys(f, "1");
                Click(f, "btnSpeichern");
            });
        });
        // The second count of article 2 is added to its line: 2,5 + 1,25 = 3,75 gives 000003750,
        // 250 + 50 = 300 grams, 3 + 1 = 4 units.
        Assert.Equal(new[] { "00001|01|000001000|00000|00", "00002|01|000003750|00300|04" }, File.ReadAllLines(Dir + "invPocketPCInventur.txt"));
        Assert.False(File.Exists(Dir + "invPocketPCInventur1.txt"));
    }

    [Fact]
    public void Stock_calculator_returns_the_part_quantity_and_refuses_more_than_stocked()
    {
        Run(m =>
        {
            LoggedIn(m);
            Count(m, f =>
            {
                LookUp(f, "120");
                Func<string> message = null;
                OnDialog<Bestandsrechner>(b =>
                {
                    Assert.Equal("Servietten 3-lagig  ", Text(b, "textBoxArtBez"));
                    Tap(b, "textBoxLagerartikel");
                    Keys(b, "1");
                    Field<ComboBox>(b, "comboBoxME1").SelectedIndex = 2;
                    Keys(b, "2500");
                    Field<ComboBox>(b, "comboBoxME2").SelectedIndex = 0;
                    message = OnMessage();
                    // This first OK is refused with the message, and the remainder box stays
                    // empty.
                    Click(b, "btnOK");
                    Assert.Equal("", Text(b, "textBoxNochVorhanden"));
                    Keys(b, "1");
                    Tap(b, "textBoxNochVorhanden");
                    Keys(b, "250");
                    Click(b, "btnOK");
                });
                Click(f, "btnBestandsrechner");
                Assert.Equal("Teilmenge größer als Lagerartikel", message());
                // The calculator's result is written back to the count box.
                Assert.Equal("0,250", Text(f, "textBoxArtBestand"));
            });
        });
    }

    [Fact]
    public void Stock_calculator_starts_a_fresh_entry_after_a_refusal_and_asks_for_the_remainder()
    {
        Run(m =>
        {
            LoggedIn(m);
            Count(m, f =>
            {
                LookUp(f, "120");
                OnDialog<Bestandsrechner>(b =>
                {
                    Tap(b, "textBoxLagerartikel");
                    Keys(b, "1,5");
                    Field<ComboBox>(b, "comboBoxME1").SelectedIndex = 0;
                    Keys(b, "2");
                    Field<ComboBox>(b, "comboBoxME2").SelectedIndex = 0;
                    Func<string> message = OnMessage();
                    Click(b, "btnOK");
                    Assert.Equal("Teilmenge größer als Lagerartikel", message());
                    Keys(b, "2,5");
                    // After a refusal, the next keys replace the entry instead of appending to it.
                    Assert.Equal("2,500", Text(b, "textBoxLagerartikel"));
                    Click(b, "btnOK");
                    Keys(b, "1");
                    Click(b, "btnOK");
                });
                Click(f, "btnBestandsrechner");
                Assert.Equal("0,400", Text(f, "textBoxArtBestand"));
            });
        });
    }

    [Fact]
    public void Loads_a_warehouse_file_that_ends_with_a_blank_line()
    {
        // The trailing blank line must yield no fourth warehouse entry.
        File.AppendAllText(Dir + "invPocketPCLager.txt", "\r\n");
        Run(m => Assert.Equal(new[] { "01 Hauptlager", "02 Kühlhaus", "03 Bar" }, Field<ComboBox>(m, "comboBoxLager").Items.Cast<string>()));
    }

    [Fact]
    public void Changes_the_code_from_the_menu()
    {
        Run(m =>
        {
            LoggedIn(m);
            string shown = null;
            // The dialog shows the current code; C clears it, and OK stores the new code in the
            // file and in Master.passwort.
            OnDialog<FormMenuPasswort>(p => { shown = Text(p, "textBoxPW"); Keys(p, "C4321"); Click(p, "btnPW_OK"); });
            Field<MenuItem>(m, "menuItem2").PerformClick();
            Assert.Equal("1234", shown);
            Assert.Equal("4321", File.ReadAllText(Dir + "invPocketPCPasswort.txt"));
            Assert.Equal("4321", Master.passwort);
            Activate(m);
            Assert.True(Field<Button>(m, "btnOK").Enabled);
        });
    }
}
