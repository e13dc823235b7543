using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace AlmeDex.Tests
{
    /// <summary>
    /// Login by key lock, the front-end started as a process: the lock is a socat pseudo-terminal
    /// pair, its port name reaches the front-end through maske.ini's COM=, and the test writes the
    /// lock's frame for each lock type that InitSerialSchloss can choose.
    /// </summary>
    public class KeyLockTests
    {
        static byte[] Frame(string s)
        {
            return Encoding.GetEncoding(1252).GetBytes(s);
        }

        [Fact]
        public void WaiterLogsInByKeyOnEachLockType()
        {
            byte dialock = Frame("12345678").Aggregate((x, y) => (byte)(x ^ y));
            LogIn(false, null,
                Tuple.Create("AUSTROMAT", Frame("W012"), "12"),
                Tuple.Create("ADDIMAT", new byte[] { 2, 1, 2, 3, 4, 5, 6, 3, 1 ^ 2 ^ 3 ^ 4 ^ 5 ^ 6 }, "0000123456"),
                Tuple.Create("GARVOVAN", Frame("\u001ba?000000004711"), "000000004711"),
                Tuple.Create("TAGKEY", Frame("g12\r\n"), "12"),
                Tuple.Create("WMF", Frame("\u0002042\u0004"), "042"),
                Tuple.Create("DIALOCK", Frame("12345678").Concat(new byte[] { dialock, 13 }).ToArray(), "12345678"));
            LogIn(true, null, Tuple.Create("ADDIMAT", new byte[] { 2, 1, 2, 3, 4, 5, 6, 4, 0 }, "0000123456"));
        }

        [Fact]
        public void WmfKeyIsReadAfterACutFrame()
        {
            // STX and two of the code's three characters.
            LogIn(false, Frame("\u000204"), Tuple.Create("WMF", Frame("\u0002042\u0004"), "042"));
        }

        static void LogIn(bool oldAddimat, byte[] cut, params Tuple<string, byte[], string>[] locks)
        {
            using (Backend b = new Backend())
            using (Process socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=lock") { WorkingDirectory = b.Dir, UseShellExecute = false }))
            {
                try
                {
                    File.AppendAllLines(Path.Combine(b.Dir, "maske.ini"), new[] { "COM=" + Path.Combine(b.Dir, "COM1"), "USEOLDADDIMATVERSION=" + (oldAddimat ? 1 : 0) });
                    Backend.Wait(() => File.Exists(Path.Combine(b.Dir, "lock")) && File.Exists(Path.Combine(b.Dir, "COM1")));
                    b.StartProcess(Path.Combine(Backend.Bin, "libptymodem.so"));
                    using (FileStream device = new FileStream(Path.Combine(b.Dir, "lock"), FileMode.Open, FileAccess.Write))
                    {
                        foreach (var l in locks)
                        {
                            b.Send("SHOW-DBOXANMELDUNG", "00|" + l.Item1 + "|1|9600|8|1|N|N|0|250315|0|0400");
                            // Taken, the instruction opens the port.
                            Backend.Wait(() => !File.Exists(Path.Combine(b.Dir, "code-maske001.txt")));
                            int polls = 0;
                            Assert.Equal(new[] { "OK", l.Item3 + "|" }, b.Answer(() =>
                            {
                                // A cut frame (of a key pulled too soon) goes half a round before
                                // each whole one, and the first two rounds alone.
                                int p = polls++;
                                byte[] frame = p % 10 == 0 ? cut ?? l.Item2 : p % 10 == 5 && p > 10 && cut != null ? l.Item2 : null;
                                if (frame != null)
                                {
                                    device.Write(frame, 0, frame.Length);
                                    device.Flush();
                                }
                            }));
                        }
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
