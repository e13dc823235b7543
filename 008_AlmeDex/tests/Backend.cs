using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using AlmeDex;

// The front-ends that the tests start in this process share its statics and current folder, and
// Windows Forms on Mono takes one program at a time: the tests run one after the other.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace AlmeDex.Tests
{
    /// <summary>
    /// Plays the till back end for one front-end: copies the example set of workstation 001 to a
    /// temporary folder, starts the front-end on it as Main does (in this process, or as a process),
    /// writes instructions to code-maske001.txt and reads the answers from maske-code001.txt.
    /// </summary>
    sealed class Backend : IDisposable
    {
        static readonly Encoding Cp1252 = Encoding.GetEncoding(1252);
        public static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "almedex-" + Guid.NewGuid().ToString("N"));
        private Form main;
        private Thread ui;
        private Process process;
        private Form clicked;
        private readonly List<Form> seen = new List<Form>();
        private string oldDirectory;

        private readonly string flags, chip;

        /// <summary>
        /// flags and chip are the start line's flags and chip reader fields (reader|port|baud|data
        /// bits); the sections' colour is 17 (black on cyan).
        /// </summary>
        public Backend(string flags = "0000000", string chip = "||0|0")
        {
            this.flags = flags;
            this.chip = chip;
            Directory.CreateDirectory(Dir);
            foreach (string f in Directory.GetFiles(Path.Combine(Bin, "..", "..", "..", "..", "example")))
                File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)));
        }

        private string[] Args
        {
            get { return new[] { "001", flags + "|" + Dir + "|" + Dir + "|+|0|+|0|Test|||" + chip + "||||||17" }; }
        }

        public Backend StartHere()
        {
            // The program's static settings start fresh, as in a process of its own.
            foreach (System.Reflection.FieldInfo f in typeof(clsVariablen).GetFields(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic))
                if (!f.IsLiteral && !f.IsInitOnly)
                    f.SetValue(null, f.FieldType.IsValueType ? Activator.CreateInstance(f.FieldType) : null);
            typeof(clsVariablen).TypeInitializer.Invoke(null, null);
            oldDirectory = Environment.CurrentDirectory;
            Environment.CurrentDirectory = Dir;
            ui = new Thread(() => typeof(frmMaskenMain).Assembly.EntryPoint.Invoke(null, new object[] { Args }));
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            main = Wait(() => Application.OpenForms.OfType<frmMaskenMain>().FirstOrDefault(f => f.Visible));
            return this;
        }

        /// <summary>The front-end's process (StartProcess).</summary>
        public Process Process
        {
            get { return process; }
        }

        public Backend StartProcess(string preload)
        {
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "maske.exe") + "\" " + string.Join(" ", Args.Select(a => "\"" + a + "\"")));
            psi.WorkingDirectory = Dir;
            psi.UseShellExecute = false;
            psi.EnvironmentVariables["LD_PRELOAD"] = preload;
            process = Process.Start(psi);
            return this;
        }

        public void Send(params string[] lines)
        {
            string file = Path.Combine(Dir, "code-maske001.txt");
            Wait(() => !File.Exists(file));
            File.WriteAllLines(file + ".tmp", lines, Cp1252);
            File.Move(file + ".tmp", file);
        }

        /// <summary>
        /// Waits for the answer (calling poll meanwhile), reads and deletes it; in this process it
        /// then waits until the dialog last clicked has closed (unless it stays open).
        /// </summary>
        public string[] Answer(Action poll = null, bool staysOpen = false)
        {
            string file = Path.Combine(Dir, "maske-code001.txt");
            string[] lines = Wait(() =>
            {
                if (poll != null)
                    poll();
                return File.Exists(file) ? File.ReadAllLines(file, Cp1252) : new string[0];
            }, 30);
            File.Delete(file);
            if (clicked != null && !staysOpen)
                Wait(() => OnUi(() => !clicked.Visible));
            return lines;
        }

        public T Dialog<T>() where T : Form
        {
            T dialog = Wait(() => OnUi(() => Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible)));
            seen.Add(dialog);
            return dialog;
        }

        public static Control Find(Form f, string name)
        {
            return f.Controls.Find(name, true)[0];
        }

        /// <summary>Clicks the named button, or the keypad keys of the digits given.</summary>
        public void Click(Form f, params string[] names)
        {
            clicked = f;
            foreach (string name in names)
                main.BeginInvoke((Action)(() => ((Button)Find(f, name)).PerformClick()));
        }

        /// <summary>
        /// Clicks the first button of a window that stays open which pick chooses (keys made at run
        /// time have no name), once it is there.
        /// </summary>
        public void Press(Form f, Func<Button, bool> pick)
        {
            Button b = Wait(() => OnUi(() => Buttons(f).FirstOrDefault(x => x.Visible && pick(x))));
            main.BeginInvoke((Action)b.PerformClick);
        }

        public void Press(Form f, string name)
        {
            Press(f, x => x.Name == name);
        }

        /// <summary>
        /// Raises the window's Activated event, as a window manager does when the window comes to
        /// the front (plain Xvfb has none).
        /// </summary>
        public void Activate(Form f)
        {
            OnUi(() => typeof(Form).GetMethod("OnActivated", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(f, new object[] { EventArgs.Empty }));
        }

        /// <summary>
        /// Types on the keyboard into the window's focused control: a character message for each
        /// character, a key message for each \r (Return). (The program's on-screen keys send their
        /// keys by SendKeys, which Mono hands only to the window a window manager has activated.)
        /// </summary>
        public void Keyboard(Form f, string keys)
        {
            System.Reflection.MethodInfo wndProc = typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            OnUi(() =>
            {
                Control c = f.ActiveControl;
                foreach (char k in keys)
                    wndProc.Invoke(c, new object[] { k == '\r' ? Message.Create(c.Handle, 0x100, (IntPtr)Keys.Return, IntPtr.Zero) : Message.Create(c.Handle, 0x102, (IntPtr)k, IntPtr.Zero) });
                return true;
            });
        }

        /// <summary>Waits for the box of MessageBox.Show (Mono's MessageBoxForm).</summary>
        public Form SystemMessageBox()
        {
            return Wait(() => OnUi(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm")));
        }

        public static IEnumerable<Button> Buttons(Control c)
        {
            return c.Controls.Cast<Control>().SelectMany(x => (x is Button ? new[] { (Button)x } : new Button[0]).Concat(Buttons(x)));
        }

        public void Type(Form f, string digits)
        {
            Click(f, digits.Select(c => "btn" + c).ToArray());
        }

        public T OnUi<T>(Func<T> f)
        {
            return (T)main.Invoke(f);
        }

        /// <summary>Polls until the value is there (not null, not false, not empty) or fails.</summary>
        public static T Wait<T>(Func<T> get, int seconds = 20)
        {
            for (DateTime end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(50))
            {
                try
                {
                    T value = get();
                    if (value != null && !value.Equals(false) && !(value is string[] && ((string[])(object)value).Length == 0))
                        return value;
                }
                catch (Exception e) when (e is InvalidOperationException || e is IOException) { }
            }
            throw new TimeoutException("no answer from the front-end");
        }

        public void Dispose()
        {
            if (main != null)
            {
                // Closes the dialogs that the test left open, innermost first, each once its modal
                // loop has ended, then disposes every window it met and ends the program.
                foreach (Form f in OnUi(() => Application.OpenForms.Cast<Form>().Where(f => f != main && f.Modal).Reverse().ToArray()))
                {
                    main.Invoke((Action)f.Close);
                    Wait(() => OnUi(() => !f.Modal));
                }
                main.Invoke((Action)(() => seen.ForEach(f => f.Dispose())));
                main.BeginInvoke((Action)main.Close);
                ui.Join(20000);
                Environment.CurrentDirectory = oldDirectory;
            }
            if (process != null)
            {
                if (!process.HasExited)
                    process.Kill();
                process.WaitForExit();
            }
            try { Directory.Delete(Dir, true); } catch (IOException) { }
        }
    }
}
