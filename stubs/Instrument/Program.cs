// STAND-IN for the press-monitoring instrument, its programmer (bootloader) and the Ethernet
// device servers in front of it: a device that cannot be had here. It answers on loopback UDP
// only, computing each reply from what it receives and from its memory image (memory.txt):
//   127.0.0.1:1001   the instrument link (TRO1protocol frames) and, after a restart, the
//                    programmer that TRO1updater talks to;
//   127.0.0.1:65535  two device servers (discovery "X"/"Y" and the set-up commands).
// Setting: INSTRUMENT_FLASH_DUMP (environment) names a file where the words programmed are
// written, one "address:low:high" line each, when programming ends.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Instrument
{
    /// <summary>
    /// Loads a 1024-byte memory image from the hex lines of memory.txt, takes update mode from bit
    /// 7 of byte 4, and answers UDP on port 1001 from a background thread and on port 65535 from
    /// the main thread. On 1001, a datagram whose first byte n gives its length n+1 and whose last
    /// byte is the sum check goes to Command, and the reply is the request, a length byte, the data
    /// and a check over those three. After command 13, a lone byte 123 starts programming; unframed
    /// datagrams then go to Programmer, whose command 16 makes the next datagram be decoded into
    /// Flash. On 65535 each DeviceServer answers separately, so a "W" naming one MAC deselects the
    /// other.
    /// </summary>
    class Program
    {
        const byte ProgrammerVersion = 145;   // 128 + 17: answers update files with header "174"
        const int BankSize = 512, BlockSize = 64;

        static byte[] Memory = new byte[1024];
        static bool UpdateMode, Restarted, Programming;
        static int PendingWrite = -1;
        static readonly Dictionary<int, byte> Flash = new Dictionary<int, byte>();

        static void Main(string[] args)
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string line in File.ReadAllLines(Path.Combine(dir, "memory.txt")))
            {
                if (line.StartsWith("#") || !line.Contains(":")) continue;
                string[] parts = line.Split(':');
                int addr = Convert.ToInt32(parts[0], 16);
                foreach (string hex in parts[1].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                    Memory[addr++] = Convert.ToByte(hex, 16);
            }
            UpdateMode = (Memory[4] & 0x80) != 0;
            var servers = new DeviceServer[]
            {
                new DeviceServer("0.36.119.16.32.48", "TROA", "Z.Q.K.", "127.0.0.1", "255.0.0.0", "127.0.0.254"),
                new DeviceServer("0.36.119.16.32.49", "TRO2", "Z.Q.K.", "127.0.0.1", "255.0.0.0", "127.0.0.254"),
            };
            new Thread(() => Serve(1001, Instrument)) { IsBackground = true }.Start();
            Console.WriteLine("Instrument stand-in on 127.0.0.1:1001, device servers on 127.0.0.1:65535");
            Serve(65535, request => servers.Select(s => s.Answer(Encoding.ASCII.GetString(request)))
                                           .Where(a => a != null).Select(a => Encoding.ASCII.GetBytes(a)));
        }

        static void Serve(int port, Func<byte[], IEnumerable<byte[]>> answer)
        {
            var socket = new UdpClient(new IPEndPoint(IPAddress.Loopback, port));
            while (true)
            {
                IPEndPoint from = null;
                byte[] request = socket.Receive(ref from);
                foreach (byte[] reply in answer(request).ToList())
                    socket.Send(reply, reply.Length, from);
            }
        }

        static IEnumerable<byte[]> Instrument(byte[] d)
        {
            int n = d[0];
            bool frame = d.Length == n + 1 && n >= 2 && Check(d, 0, n) == d[n];
            if (PendingWrite >= 0 || (Programming && !frame) || (Restarted && d.Length == 1 && n == 123))
                return Programmer(d);
            if (d.Length == 1 && n == 0) return new[] { d };
            if (!frame) return new byte[0][];
            Programming = Restarted = false;
            byte[] data = Command(d[1], d.Skip(2).Take(n - 2).ToArray());
            if (data == null) return new byte[0][];
            var reply = new List<byte>(d) { (byte)(data.Length + 1) };
            reply.AddRange(data);
            reply.Add(Check(reply.ToArray(), n + 1, data.Length + 1));
            return new[] { reply.ToArray() };
        }

        /// <summary>Low byte of the sum, 0 sent as 1.</summary>
        static byte Check(byte[] b, int from, int count)
        {
            int sum = 0;
            for (int i = from; i < from + count; i++) sum += b[i];
            return (byte)((sum & 255) == 0 ? 1 : sum & 255);
        }

        static byte[] Command(byte command, byte[] a)
        {
            int addr = a.Length >= 3 ? a[0] | a[1] << 8 | a[2] << 16 : 0;
            switch (command)
            {
                case 1: return new byte[] { (byte)((UpdateMode ? 0x80 : 0) | 16), 25 };
                case 12:
                    if (UpdateMode) return new byte[] { 0 };
                    // CPU 4.12, encoder 1.50, ADC 2 with 20 mA inputs 1 and 6, header 360 bytes,
                    // exchange buffer 0x7000 (64 bytes), hardware 3.
                    return new byte[] { 0x9C, 0x01, 51, 0x1A, 0x68, 0x01, 0x00, 0x70, 0x00, 64, 0, 0, 3, 0, 0, 0 };
                case 15:
                    if (addr + a[3] > Memory.Length || a[3] > 18) return null;
                    return Memory.Skip(addr).Take(a[3]).ToArray();
                case 14:
                    if (addr + a[3] > Memory.Length || a.Length < 4 + a[3]) return null;
                    Array.Copy(a, 4, Memory, addr, a[3]);
                    return new byte[] { 1 };
                case 18:
                case 20: return new byte[] { 1 };
                case 13:
                    UpdateMode = (Memory[4] & 0x80) != 0;
                    Restarted = true;
                    Console.WriteLine("Restart: update mode " + (UpdateMode ? "on" : "off"));
                    return new byte[] { 1 };
            }
            return null;
        }

        /// <summary>Erased flash reads 0xFF.</summary>
        static int FlashByte(int addr)
        {
            byte b;
            return Flash.TryGetValue(addr, out b) ? b : 0xFF;
        }

        static IEnumerable<byte[]> Programmer(byte[] d)
        {
            if (PendingWrite >= 0)
            {
                // Inverse of TRO1updater.AddByteCodificato: flip bit 4, rotate left, flip bit 64
                // at positions 0 and 3 of every four.
                for (int i = 0; i < d.Length; i++)
                {
                    int v = d[i] ^ 4;
                    v = ((v << 1) | (v >> 7)) & 255;
                    if (i % 4 == 0 || i % 4 == 3) v ^= 64;
                    Flash[PendingWrite + i] = (byte)v;
                }
                PendingWrite = -1;
                return new[] { new byte[] { 1 } };
            }
            int addr = d.Length >= 4 ? d[1] | d[2] << 8 | d[3] << 16 : 0;
            switch (d[0])
            {
                case 123:
                    Programming = true;
                    return new[] { new[] { ProgrammerVersion } };
                case 14:
                    for (int i = addr; i < addr + BankSize; i++) Flash.Remove(i);
                    return new[] { new byte[] { 1, 1 } };
                case 18:
                    int sum = 0;
                    for (int i = addr; i < addr + BlockSize; i++)
                        sum += (((FlashByte(i) << 1) | (FlashByte(i) >> 7)) & 255) ^ 0x20;
                    return new[] { new byte[] { 1, (byte)sum } };
                case 16:
                    PendingWrite = addr;
                    return new[] { new byte[] { 1 } };
                case 12:
                    Programming = Restarted = false;
                    var words = Flash.Keys.Select(k => k & ~1).Distinct().OrderBy(k => k)
                        .Where(k => FlashByte(k) != 0xFF || FlashByte(k + 1) != 0xFF).ToList();
                    Console.WriteLine("Programming ended: {0} words written, 0x{1:X} to 0x{2:X}", words.Count,
                        words.DefaultIfEmpty().Min(), words.DefaultIfEmpty().Max() + 1);
                    string dump = Environment.GetEnvironmentVariable("INSTRUMENT_FLASH_DUMP");
                    if (!string.IsNullOrEmpty(dump))
                        File.WriteAllLines(dump, words.Select(k => k + ":" + FlashByte(k) + ":" + FlashByte(k + 1)));
                    return new byte[0][];
            }
            return new byte[0][];
        }
    }

    /// <summary>
    /// One Ethernet device server: answers discovery, and the commands that follow "W" with its
    /// MAC, keeping what they set.
    /// </summary>
    class DeviceServer
    {
        readonly string Mac;
        readonly Dictionary<string, string> Settings = new Dictionary<string, string>();
        bool Selected;

        public DeviceServer(string mac, string device, string owner, string ip, string mask, string gateway)
        {
            Mac = mac;
            Settings["SDN"] = device;
            Settings["SON"] = owner;
            Settings["IP"] = ip;
            Settings["SNM"] = mask;
            Settings["SGI"] = gateway;
            Settings["SPN"] = "1001";
        }

        public string Answer(string r)
        {
            if (r == "X") return "A" + Mac + "/" + Settings["IP"] + "/0/0/" + Settings["SON"] + "/" + Settings["SDN"];
            if (r == "Y") return "B" + Mac + "/" + Settings["IP"] + "/3/0/" + Settings["SON"] + "/" + Settings["SDN"] + "/12/0";
            if (r.StartsWith("W")) return (Selected = r.Substring(1) == Mac) ? "A" : null;
            if (r.StartsWith("A") && r.Contains("//"))
            {
                if (r.Substring(1, r.IndexOf("//") - 1) != Mac) return null;
                Settings["IP"] = r.Substring(r.IndexOf("//") + 2);
                Console.WriteLine("Device " + Mac + ": IP " + Settings["IP"]);
                return "A";
            }
            if (!Selected) return null;
            switch (r)
            {
                case "L": return "A";
                case "GIP": return "A" + Settings["IP"];
                case "GNM": return "A" + Settings["SNM"];
                case "GGI": return "A" + Settings["SGI"];
                case "GPN": return "A" + Settings["SPN"];
                case "O": Selected = false; return "A";
            }
            foreach (string set in new[] { "SDCA", "SNM", "SGI", "SON", "SDN", "SBR", "SSI", "SFC", "SDS" })
                if (r.StartsWith(set))
                {
                    Settings[set] = r.Substring(set.Length);
                    Console.WriteLine("Device " + Mac + ": " + set + " " + Settings[set]);
                    return "A";
                }
            return null;
        }
    }
}
