using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using AlmeDex.Forms;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// Chip payment through each reader the start line can name, and charging and managing chips:
    /// the Evis and Microtronic readers are their stand-ins (the test lays the chip in the till
    /// folder's chipleser.txt, as a user does), the Sipass reader is a socat pseudo-terminal pair on
    /// which the test plays the reader.
    /// </summary>
    public class ChipTests
    {
        const string ChipStatusEvis = "1|4711      |000|000|000|0000004711|000002000|000065535||0|";

        [Fact]
        public void PaysByEvisChip()
        {
            // Flag 6: the reader is polled.
            using (Backend b = new Backend("0000001", "E|1|9600|8"))
            {
                File.WriteAllText(Path.Combine(b.Dir, "chipleser.txt"), "4711|2000");
                b.StartHere();
                DboxBonieren w = OrderEntryTests.Open(b);
                Assert.Equal(new[] { "CHIPSTATUS", ChipStatusEvis }, b.Answer());
                Pay(b, w, "4711|1500");
                Assert.Equal("4711|1500", File.ReadAllText(Path.Combine(b.Dir, "chipleser.txt")));
            }
        }

        [Fact]
        public void PaysByMicrotronicChip()
        {
            using (Backend b = new Backend("0000001", "M|1|9600|8"))
            {
                File.WriteAllText(Path.Combine(b.Dir, "chipleser.txt"), "4711|2000");
                // The reader's access code (eight bytes) comes before [MASKE].
                string ini = Path.Combine(b.Dir, "maske.ini");
                File.WriteAllText(ini, "[MICROTRONIC]\r\nACCKEY=1,2,3,4\r\nACCCODE=5,6,7,8\r\n" + File.ReadAllText(ini));
                b.StartHere();
                DboxBonieren w = OrderEntryTests.Open(b);
                Assert.Equal(new[] { "CHIPSTATUS", "1|4711|000|000|000|0000004711|000002000|000000000||0|" }, b.Answer());
                // The Microtronic chip is named by its serial number.
                Pay(b, w, "4711|1500");
                Assert.Equal("4711|1500", File.ReadAllText(Path.Combine(b.Dir, "chipleser.txt")));
            }
        }

        /// <summary>
        /// After the table's refresh the chip key pays; the back end then has the chip's new balance
        /// written (chip|balance in cents).
        /// </summary>
        static void Pay(Backend b, DboxBonieren w, string abbuchen)
        {
            OrderEntryTests.Refreshed(b, w);
            Backend.Wait(() => b.OnUi(() => Backend.Find(w, "btnZwBon").Enabled && Backend.Find(w, "lblChip").Text == "Guthaben ausreichend"));
            b.Press(w, "btnZwBon");
            Assert.Equal(new[] { "PBTXTNR20|Chip" }, b.Answer());
            b.Send("SHOW-DBOXCHIPABBUCHEN", abbuchen);
            Assert.Equal(new[] { "OK" }, b.Answer());
        }

        [Fact]
        public void ChargesAndManagesChips()
        {
            using (Backend b = new Backend("0000000", "E|1|9600|8"))
            {
                File.WriteAllText(Path.Combine(b.Dir, "chipleser.txt"), "4711|2000");
                b.StartHere();
                DboxBonieren w = OrderEntryTests.Open(b);
                b.Send("SHOW-DBOXCHIPAUFWERTEN");
                frmDboxChipAufwerten aufwerten = b.Dialog<frmDboxChipAufwerten>();
                Assert.Equal("Chip 4711: 20,00", b.OnUi(() => Backend.Find(aufwerten, "lblInfo").Text));
                b.Type(aufwerten, "10");
                b.Click(aufwerten, "btnOK");
                Assert.Equal(new[] { "OK", "000001000|" + ChipStatusEvis.Replace("000002000", "000003000") }, b.Answer());
                Assert.Equal("4711|3000", File.ReadAllText(Path.Combine(b.Dir, "chipleser.txt")));

                b.Send("SHOW-DBOXCHIPVERWALTUNG");
                frmShowDboxChipVerwaltung verwaltung = b.Dialog<frmShowDboxChipVerwaltung>();
                b.OnUi(() => Backend.Find(verwaltung, "txtSuche").Text = "huber");
                b.Click(verwaltung, "btnOK");
                Assert.Equal(new[] { "OK", "4712|Huber Josef|0816|1|" }, b.Answer());

                // A chip number typed in (key 29) is handed on as the chip read.
                b.Press(w, "btnZwBonSB");
                frmShowDboxChipManuell manuell = b.Dialog<frmShowDboxChipManuell>();
                b.Type(manuell, "4711");
                Backend.Wait(() => b.OnUi(() => Backend.Find(manuell, "lblInfo").Text == "Maier Anna"));
                b.Click(manuell, "btnOK");
                Assert.Equal(new[] { "CHIPSTATUS", "1|4711|000|000|000|0000004711|000000000|000000000||0|" }, b.Answer());
            }
        }

        [Fact]
        public void ReadsASipassCardOnTheSerialPort()
        {
            using (Backend b = new Backend("0000000", "S|5|9600|7"))
            using (Process socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=COM5 pty,raw,echo=0,link=reader") { WorkingDirectory = b.Dir, UseShellExecute = false }))
            {
                try
                {
                    Backend.Wait(() => File.Exists(Path.Combine(b.Dir, "reader")) && File.Exists(Path.Combine(b.Dir, "COM5")));
                    b.StartProcess(Path.Combine(Backend.Bin, "libptymodem.so"));
                    using (FileStream polls = new FileStream(Path.Combine(b.Dir, "reader"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    using (FileStream reader = new FileStream(Path.Combine(b.Dir, "reader"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite))
                    {
                        b.Send("SHOW-DBOXBONIEREN", OrderEntryTests.Tisch);
                        Assert.Equal(new[] { "PREISE?", "GETR|" }, b.Answer());
                        b.Send("REFRESH-DBOXPREISE", "280|260");
                        // The front-end polls the reader (0x15); it answers with the card: STX,
                        // 0x60, four characters, the eight digits as 0x60 + digit, the XOR of all
                        // before, ETX. A 1200 baud line brings the first three bytes first.
                        byte[] poll = new byte[1];
                        Assert.True(Task.Run(() => polls.Read(poll, 0, 1)).Wait(10000));
                        Assert.Equal(0x15, poll[0]);
                        byte[] frame = new byte[] { 2, 0x60, 0x60, 0x60, 0x60, 0x61 }.Concat("00004711".Select(c => (byte)(0x60 + c - '0'))).ToArray();
                        frame = frame.Concat(new[] { frame.Aggregate((x, y) => (byte)(x ^ y)), (byte)3 }).ToArray();
                        reader.Write(frame, 0, 3);
                        reader.Flush();
                        System.Threading.Thread.Sleep(100);
                        reader.Write(frame, 3, frame.Length - 3);
                        reader.Flush();
                        Assert.Equal(new[] { "CHIPSTATUS", "1|0|000|000|000|0000004711|000000000|000000000||0|" }, b.Answer());
                    }
                }
                finally
                {
                    socat.Kill();
                }
            }
        }
    }
}
