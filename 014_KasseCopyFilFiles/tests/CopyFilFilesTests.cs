/*
 * Runs the built program as a separate process in a copy of the example's branch or head-office
 * folder, and waits for files written into one folder to turn up, with the same content, in the
 * other. Each test gets its own temporary root holding both folders. Put writes the files and
 * Until polls for the result. Stop runs in a finally block, so no copy of the program outlives its
 * test. The vanishing of the .chk control files is the sign that a set has been moved.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Xunit;

// Starts the program as a user would, in the example's branch or head-office folder (copied to a
// fresh place), and watches the files move on its 5-second timer. The tests of one class run one
// after another, so no two copies of the program meet unless a test wants them to.
public class CopyFilFilesTests
{
    /// <summary>
    /// The test output folder, which holds the program and the example's Filiale and Zentrale
    /// folders.
    /// </summary>
    static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
    string fil, zen;

    public CopyFilFilesTests()
    {
        string root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        fil = Path.Combine(root, "Filiale");
        zen = Path.Combine(root, "Zentrale");
        foreach (string dir in new[] { fil, zen })
        {
            Directory.CreateDirectory(dir);
            // Copies the example files of the folder with the same name, so each test starts from
            // them and not from files that another test moved.
            foreach (string f in Directory.GetFiles(Path.Combine(Bin, "example", Path.GetFileName(dir))))
                File.Copy(f, Path.Combine(dir, Path.GetFileName(f)));
        }
    }

    static Process Start(string dir, string branch)
    {
        // The program is started through mono with the branch number as its only argument, and the
        // working folder is the folder it runs in.
        var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "KasseCopyFilFiles.exe") + "\" " + branch);
        psi.WorkingDirectory = dir;
        psi.UseShellExecute = false;
        return Process.Start(psi);
    }

    static bool Until(Func<bool> done)
    {
        // Polls every 200 ms up to 150 times, about 30 seconds, then checks once more so that a
        // condition met during the last sleep still counts.
        for (int i = 0; i < 150 && !done(); i++)
            Thread.Sleep(200);
        return done();
    }

    static void Stop(Process p)
    {
        if (!p.HasExited)
            p.Kill();
        p.WaitForExit();
    }

    static void Put(string dir, params string[] names)
    {
        // Each file's content is its own name, so AssertMoved can tell the moved file from any
        // other by reading it.
        foreach (string n in names)
            File.WriteAllText(Path.Combine(dir, n), n);
    }

    static void AssertMoved(string from, string to, params string[] names)
    {
        foreach (string n in names)
        {
            Assert.False(File.Exists(Path.Combine(from, n)), n);
            Assert.Equal(n, File.ReadAllText(Path.Combine(to, n)));
        }
    }

    [Fact]
    public void A_branch_sends_its_protocols_and_stock_transfers_with_their_control_files_to_head_office()
    {
        string[] set = { "kapr0110.#01", "karz0110.#01", "karp0110.#01", "kawe0110.#01", "kast0110.#01", "chkx01.chk",
                         "kawe0210.U02", "kast0210.U02", "chku02.chk" };
        Put(fil, set);
        Process p = Start(fil, "1");
        try
        {
            Assert.True(Until(() => !File.Exists(Path.Combine(fil, "chkx01.chk")) && !File.Exists(Path.Combine(fil, "chku02.chk"))));
            AssertMoved(fil, zen, set);
        }
        finally { Stop(p); }
    }

    // The drive is there but its marker is gone: the branch writes it again and goes on sending.
    [Fact]
    public void A_branch_writes_the_drives_marker_again_and_goes_on_sending()
    {
        string[] set = { "kapr0110.#01", "karz0110.#01", "karp0110.#01", "kawe0110.#01", "kast0110.#01", "chkx01.chk" };
        Process p = Start(fil, "1");
        try
        {
            // Waiting for chkfile.chk first makes sure the program has run at least once before
            // its marker is taken away.
            Assert.True(Until(() => File.Exists(Path.Combine(zen, "chkfile.chk"))));
            File.Delete(Path.Combine(zen, "chkfile.chk"));
            Put(fil, set);
            Assert.True(Until(() => !File.Exists(Path.Combine(fil, "chkx01.chk"))));
            AssertMoved(fil, zen, set);
        }
        finally { Stop(p); }
    }

    [Fact]
    public void Head_office_sends_article_supplier_and_guest_files_back_to_the_branch()
    {
        string[] set = { "kaar0110.A01", "kaar0130.A01", "arex01.chk", "kali0110.A01", "liex01.chk", "hoga0110.A01", "gaex01.chk" };
        Put(zen, set);
        Process p = Start(zen, "0");
        try
        {
            Assert.True(Until(() => !File.Exists(Path.Combine(zen, "arex01.chk")) && !File.Exists(Path.Combine(zen, "liex01.chk"))
                                    && !File.Exists(Path.Combine(zen, "gaex01.chk"))));
            AssertMoved(zen, fil, set);
        }
        finally { Stop(p); }
    }

    [Fact]
    public void Head_office_moves_the_next_branchs_article_files_when_one_branch_has_no_small_file()
    {
        // Branch 01 has only kaar0110 and no kaar0130, while branch 02 has both; all five files
        // must still arrive.
        string[] set = { "kaar0110.A01", "arex01.chk", "kaar0210.A02", "kaar0230.A02", "arex02.chk" };
        Put(zen, set);
        Process p = Start(zen, "0");
        try
        {
            Assert.True(Until(() => !File.Exists(Path.Combine(zen, "arex01.chk")) && !File.Exists(Path.Combine(zen, "arex02.chk"))));
            AssertMoved(zen, fil, set);
        }
        finally { Stop(p); }
    }

    [Fact]
    public void A_second_copy_ends_at_once_and_the_first_keeps_running()
    {
        Process first = Start(fil, "1");
        try
        {
            Assert.True(Until(() => File.Exists(Path.Combine(zen, "chkfile.chk"))));
            Process second = Start(fil, "1");
            // The second copy must end within 15 seconds on its own; Stop is called either way, so
            // a copy that hangs does not outlive the test.
            bool ended = second.WaitForExit(15000);
            Stop(second);
            Assert.True(ended);
            Assert.False(first.HasExited);
        }
        finally { Stop(first); }
    }
}
