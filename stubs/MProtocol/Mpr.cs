// Stand-in for the outside Microtronic chip-reader library MProtocol (Mpr: the reader, Mpu: field
// packing in a block). A device can't be had here: this plain stand-in is one reader on the port
// named to Init. The chip lying on it is the line "number|balance in cents" of chipleser.txt in the
// current folder (the till folder), which the user writes (no file or an empty one: no chip): the
// number is its serial and user number (header block 0xC002), the balance is in its vend block 1 (the
// blocks' other bytes live in memory). Each poll and block read reads it; a written block writes it back.
using System.Collections.Generic;
using System.IO;

namespace MProtocol
{
    public class Mpr
    {
        private static readonly Dictionary<string, byte[]> accessCodes = new Dictionary<string, byte[]>();
        private static readonly Dictionary<int, byte[]> blocks = new Dictionary<int, byte[]> { { 0xC002, new byte[8] }, { 1, new byte[8] } };
        private static string port = string.Empty;

        // The chip on the reader: number and balance (laid into its blocks), or null when none lies there.
        private static uint[] Chip()
        {
            string line = File.Exists("chipleser.txt") ? File.ReadAllText("chipleser.txt").Trim() : string.Empty;
            uint[] chip = line.Length == 0 ? null : System.Array.ConvertAll(line.Split('|'), uint.Parse);
            if (chip != null) { Mpu.SetField(blocks[0xC002], 5, 3, chip[0]); Mpu.SetField(blocks[1], 0, 3, chip[1]); }
            return chip;
        }

        public static uint PutAccs(string name, byte[] acc) { accessCodes[name] = (byte[])acc.Clone(); return 0; }

        public static uint GetAccs(string name, byte[] acc)
        {
            if (!accessCodes.ContainsKey(name)) return 1;
            accessCodes[name].CopyTo(acc, 0);
            return 0;
        }

        public static uint Init(string portName) { port = portName ?? string.Empty; return port.Length > 0 ? 1u : 0u; }

        public static void DllVers(out uint major, out uint minor, out uint build, out string name) { major = 1; minor = 0; build = 0; name = "MProtocol stand-in"; }

        public static void GetName(uint index, out string name) { name = "M-Protocol reader " + port; }

        public uint Open(uint device, byte[] access) { return device == 0 && port.Length > 0 ? 0u : 0x0101u; }

        public void AppVers(out uint major, out uint minor, out uint build, out string name) { DllVers(out major, out minor, out build, out name); }

        public void ReaderState(uint state) { }

        public void Display(int line, int column, string text) { }

        public void DoPoll(int command, int timeout, int retry, ref byte state, ref byte type, ref uint serial, ref uint atq)
        {
            uint[] chip = Chip();
            state = (byte)(chip == null ? 0 : 0x07); type = 1; serial = chip == null ? 0 : chip[0]; atq = 0;
        }

        public uint GetBlockAttr(int block, out byte type, out byte aka, out byte bka, out byte fuse, out ushort number, out ushort length)
        {
            type = (byte)(block == 1 ? 0x01 : 0); aka = 1; bka = 1; fuse = 0xff; number = (ushort)block; length = 8;
            return blocks.ContainsKey(block) ? 0u : 0x0201u;
        }

        public uint ReadBlock(int block, byte[] buffer, out byte bka, out byte fuse)
        {
            bka = 1; fuse = 0xff;
            if (!blocks.ContainsKey(block) || Chip() == null) return 0x0201;
            blocks[block].CopyTo(buffer, 0);
            return 0;
        }

        public uint WriteBlock(int block, byte[] buffer, byte mask, out byte aka, out byte bka)
        {
            aka = 1; bka = 1;
            uint[] chip = Chip();
            if (!blocks.ContainsKey(block) || chip == null) return 0x0201;
            for (int i = 0; i < 8; i++)
                if ((mask & (1 << i)) != 0) blocks[block][i] = buffer[i];
            File.WriteAllText("chipleser.txt", chip[0] + "|" + Mpu.GetField(blocks[1], 0, 3));
            return 0;
        }
    }

    public static class Mpu
    {
        /// <summary>An unsigned number of length bytes at offset, most significant byte first.</summary>
        public static uint GetField(byte[] buffer, int offset, int length)
        {
            uint v = 0;
            for (int i = 0; i < length; i++) v = (v << 8) | buffer[offset + i];
            return v;
        }

        public static void SetField(byte[] buffer, int offset, int length, uint value)
        {
            for (int i = length - 1; i >= 0; i--) { buffer[offset + i] = (byte)value; value >>= 8; }
        }

        /// <summary>One bit per byte of the field, for WriteBlock's mask.</summary>
        public static uint Mask(int offset, int length) { return ((1u << length) - 1) << offset; }
    }
}
