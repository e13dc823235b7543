/*
 * Checks the list dialogs that the back end opens, each answered by selecting a row and pressing
 * its closing button through Choose. Some lists read files written into the test directory before
 * the front end starts, while others take their rows from the instruction. Two cases lie outside
 * the lists. One is the system info, which fails its query. The other runs the front end as a
 * separate process that starts a back-end script and ends when the back end's lock is released.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// The list dialogs (occupied and open tables, stock, payment, internal accounts, waiters), the
    /// system info and the front-end's watch on the back end, each from the front-end's start.
    /// </summary>
    public class ListAndBackEndTests
    {
        /// <summary>
        /// Selects a row by zero-based index on the UI thread, presses the given button and returns
        /// the reply lines.
        /// </summary>
        static string[] Choose(Backend b, Form f, string list, int row, string ok)
        {
            b.OnUi(() => ((ListView)Backend.Find(f, list)).Items[row].Selected = true);
            b.Click(f, ok);
            return b.Answer();
        }

        [Fact]
        public void OccupiedTablesOfTheWaiterAnswerTheChosenTable()
        {
            using (Backend b = new Backend())
            {
                // The rows come from this file and not from the instruction, so the file is
                // written before the front end starts; the first field is the waiter.
                File.WriteAllLines(Path.Combine(b.Dir, "or001.txt"), new[] {
                    "K1|0000000000001200|+|4560|Maier Anna|x|K1|",
                    "K2|0000000000001400|-|1250|Huber Josef|x|K2|Zimmer 14",
                    "K1|0000000000000700|-|0|Terrasse|x|K1|" });
                b.StartHere();
                // Flags: own tables only, pre-checked, with the opening waiter; waiter K1.
                b.Send("SHOW-DBOXORDISP", "111|K1");
                DboxBelegteTische t = b.Dialog<DboxBelegteTische>();
                // Only waiter K1's rows are listed, and the K2 row is left out.
                Assert.Equal(new[] { "Maier Anna", "Terrasse" }, b.OnUi(() => ((ListView)Backend.Find(t, "lstBelegteTische")).Items.Cast<ListViewItem>().Select(i => i.Text).ToArray()));
                // The balance sums K1's amounts in cents, 4560 + 0 = 4560, shown as 45.60 in the
                // culture's format.
                Assert.Equal(45.6.ToString("F"), b.OnUi(() => Backend.Find(t, "lblSaldo").Text));
                // The answer is the chosen row's second field, then its waiter.
                Assert.Equal(new[] { "OK", "0000000000001200|K1|" }, Choose(b, t, "lstBelegteTische", 0, "btnOK"));
            }
        }

        [Fact]
        public void OpenTablesStockAndPaymentTypesAnswerTheChoice()
        {
            using (Backend b = new Backend())
            {
                // The stock list and payment type list are read from these two files.
                File.WriteAllLines(Path.Combine(b.Dir, "LAG001.txt"), new[] { "01|Hauptlager", "07|Keller" });
                File.WriteAllLines(Path.Combine(b.Dir, "ZA001.txt"), new[] { "BAR|Bargeld|0", "EC|EC-Karte|2500" });
                b.StartHere();
                b.Send("SHOW-DBOXZLDISP", "Maier Anna|12|45,60", "Zimmer 14|14|12,50");
                // Here the same SHOW-DBOXZLDISP instruction opens the open-tables dialog. Its
                // answer is the chosen row's first field alone, with no OK line.
                Assert.Equal(new[] { "Zimmer 14" }, Choose(b, b.Dialog<DboxOffeneTische>(), "lstOffeneTische", 1, "btnOK"));

                b.Send("SHOW-DBOXLAGDISP");
                // Closing the stock list answers the chosen store's number from the file, 07|.
                Assert.Equal(new[] { "OK", "07|" }, Choose(b, b.Dialog<DboxZlDisp>(), "lstZlDisp", 1, "btnClose"));

                b.Send("SHOW-DBOXZADISP");
                DboxZlDisp za = b.Dialog<DboxZlDisp>();
                // Amounts are in cents, so 2500 shows as 25,00. The 0 amount adds no column, so
                // that row reads Bargeld alone.
                Assert.Equal(new[] { "Bargeld", "EC-Karte 25,00" }, b.OnUi(() => ((ListView)Backend.Find(za, "lstZlDisp")).Items.Cast<ListViewItem>()
                    .Select(i => string.Join(" ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Skip(1).Select(s => s.Text))).ToArray()));
                Assert.Equal(new[] { "OK", "EC|" }, Choose(b, za, "lstZlDisp", 1, "btnClose"));
            }
        }

        [Fact]
        public void InternalAccountsAndWaiterOverviewAnswerTheChosenEntry()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-DBOXKIDISP", "K01|Kantine|Bar", "K02|Personal|Rechnung");
                // Internal accounts answer the whole chosen row, with each field followed by |.
                Assert.Equal(new[] { "OK", "K02|Personal|Rechnung|" }, Choose(b, b.Dialog<DboxInterneKonten>(), "lstIntern", 1, "btnOk"));

                b.Send("SHOW-DBOXKEDISP", "1|Anna|0|01|1", "2|Bert|0|07|0");
                DboxBedienerUebersicht ke = b.Dialog<DboxBedienerUebersicht>();
                // The fifth field 0 is shown as N.
                Assert.Equal("2 Bert 0 07 N", b.OnUi(() => string.Join(" ", ((ListView)Backend.Find(ke, "lstBediener")).Items[1].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))));
                Assert.Equal(new[] { "OK", "2|" }, Choose(b, ke, "lstBediener", 1, "btnOK"));
            }
        }

        /// <summary>
        /// Both need the Windows desktop: no window of a "kassa" process bears its workstation's
        /// title under Mono, so nothing is raised; Mono's System.Management has no WMI query, so
        /// GetSystemInfo shows that error and the list stays empty.
        /// </summary>
        [Fact]
        public void BringingTheBackEndToFrontAndTheSystemInfoNeedWindows()
        {
            using (Backend b = new Backend().StartHere())
            {
                b.Send("SHOW-KASSE");
                b.Send("SHOW-DBOXSYSINFO");
                // The failed query shows a system message box, which is closed before the info
                // dialog is fetched.
                Form error = b.SystemMessageBox();
                b.OnUi(() => { error.Close(); return true; });
                DboxSystemInfo info = b.Dialog<DboxSystemInfo>();
                b.Click(info, "btnClose");
                // Closing the empty info dialog answers OK.
                Assert.Equal(new[] { "OK" }, b.Answer());
            }
        }

        [Fact]
        public void BackEndIsStartedWhenNotRunningAndItsEndEndsTheFrontEnd()
        {
            using (Backend b = new Backend())
            {
                // The marker exists but no process holds its lock, so the front end takes the back
                // end as not running.
                string marker = Path.Combine(b.Dir, "WS001", "prstart.bew");
                Directory.CreateDirectory(Path.GetDirectoryName(marker));
                File.WriteAllText(marker, string.Empty);
                string kassa = Path.Combine(b.Dir, "kassa.exe");
                // kassa.exe here is a shell script that writes its arguments and working directory
                // to kassa.txt.
                File.WriteAllText(kassa, "#!/bin/sh\necho \"$@ $(pwd)\" > kassa.txt\n");
                Process.Start("chmod", "+x " + kassa).WaitForExit();
                b.StartProcess(string.Empty);
                string started = Path.Combine(b.Dir, "kassa.txt");
                // The back end is expected to be started with 001 as its argument, in the test
                // directory.
                Assert.Equal("001 " + b.Dir, Backend.Wait(() => File.Exists(started) ? File.ReadAllText(started).Trim() : null));

                // The back end runs while it holds its lock on the marker (Mono: its open file alone
                // is not seen by another process).
                using (FileStream running = File.Open(marker, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite))
                {
                    // Locking the first byte makes the back end count as running, so the front end
                    // must stay up through the five seconds.
                    running.Lock(0, 1);
                    Thread.Sleep(5000);
                    Assert.False(b.Process.HasExited);
                }
                // Once the lock is released by closing the stream, the front end ends within 20
                // seconds and the marker is gone.
                Assert.True(b.Process.WaitForExit(20000));
                Assert.False(File.Exists(marker));
            }
        }
    }
}
