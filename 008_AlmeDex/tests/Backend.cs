using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using AlmeDex;

// The front-end's state is static (one front-end a process): its tests run one after another.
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
        private string oldDirectory;

        public Backend()
        {
            Directory.CreateDirectory(Dir);
            foreach (string f in Directory.GetFiles(Path.Combine(Bin, "..", "..", "..", "..", "example")))
                File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)));
        }

        private string[] Args
        {
            get { return new[] { "001", "0000000|" + Dir + "|" + Dir + "|+|0|+|0|Test|||||0|0||||||0" }; }
        }

        public Backend StartHere()
        {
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
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "AlmeDex.exe") + "\" " + string.Join(" ", Args.Select(a => "\"" + a + "\"")));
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
        /// then waits until the dialog last clicked has closed.
        /// </summary>
        public string[] Answer(Action poll = null)
        {
            string file = Path.Combine(Dir, "maske-code001.txt");
            string[] lines = Wait(() =>
            {
                if (poll != null)
                    poll();
                return File.Exists(file) ? File.ReadAllLines(file, Cp1252) : new string[0];
            }, 30);
            File.Delete(file);
            if (clicked != null)
                Wait(() => OnUi(() => !clicked.Visible));
            return lines;
        }

        public T Dialog<T>() where T : Form
        {
            return Wait(() => OnUi(() => Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible)));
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
