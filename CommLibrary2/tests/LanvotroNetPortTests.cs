using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CommLibrary2;
using Xunit;

namespace CommLibrary2.Tests
{
    /// <summary>
    /// Discovery against the device-server stand-in (PELRIVIO_BROADCAST at 127.0.0.1), and against
    /// device servers of the test's own on 127.0.0.2.
    /// </summary>
    public class LanvotroNetPortTests
    {
        private static List<GenericComm.LanvotroNetPort.DeviceInfo> Scan(GenericComm.LanvotroNetPort port)
        {
            var found = new List<GenericComm.LanvotroNetPort.DeviceInfo>();
            var done = new ManualResetEventSlim();
            // NewDevice fires on a timer thread, hence the lock.
            GenericComm.LanvotroNetPort.NewDeviceEventHandler add = (s, e) => { lock (found) found.Add(e); };
            EventHandler end = (s, e) => done.Set();
            port.NewDevice += add;
            port.Completed += end;
            port.StartList();
            // Completed comes only after the eight broadcasts and any direct probes, each at least
            // 20 ms apart; the 10 s limit only bounds a scan that hangs.
            Assert.True(done.Wait(10000));
            port.NewDevice -= add;
            port.Completed -= end;
            return found;
        }

        [Fact]
        public void ScanListsEveryDeviceServer()
        {
            var port = new GenericComm.LanvotroNetPort();
            var found = Scan(port);
            // Sorted, so the order in which replies arrive does not matter.
            Assert.Equal(new[] { "TRO2", "TROA" }, found.Select(d => d.Device).OrderBy(d => d));
            GenericComm.LanvotroNetPort.DeviceInfo info = null;
            Assert.True(port.GetDeviceInfo("0.36.119.16.32.48", ref info));
            Assert.Equal("127.0.0.1", info.IP);
            Assert.Equal("TROA", info.Device);
        }

        [Fact]
        public void RepliesAreParsedByTheirForm()
        {
            // Traced through the parser: the second 'A' reply has only five fields and the 'Z'
            // reply has an unknown first byte, so both are dropped. DUP repeats OLD's MAC and is
            // dropped too. MID has six fields, so its build is 0.
            string[] replies = { "A1.2.3.4.5.6/x/0/0/Owner/OLD", "A1.2.3.4.5.7/x/0/0/Owner", "B1.2.3.4.5.8/x/7/0/Owner/NEW/33/1",
                                 "B1.2.3.4.5.9/x/8/0/Owner/MID", "B1.2.3.4.5.6/x/9/0/Owner/DUP/1/1", "Z1.2.3.4.5.10/x/0/0/Owner/ZZZ" };
            var device = new UdpClient(new IPEndPoint(IPAddress.Parse("127.0.0.2"), 65535));
            var answering = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        IPEndPoint from = null;
                        device.Receive(ref from);
                        foreach (string reply in replies)
                            device.Send(Encoding.ASCII.GetBytes(reply), reply.Length, from);
                    }
                }
                catch (SocketException) { }
                catch (ObjectDisposedException) { }
            }) { IsBackground = true };
            answering.Start();
            string before = Environment.GetEnvironmentVariable("PELRIVIO_BROADCAST");
            // BroadcastAddress reads this setting on each access, so the change applies to this
            // scan; the old value is restored in finally.
            Environment.SetEnvironmentVariable("PELRIVIO_BROADCAST", "127.0.0.2");
            try
            {
                var port = new GenericComm.LanvotroNetPort();
                var found = Scan(port);
                Assert.Equal(new[] { "OLD", "NEW", "MID" }, found.Select(d => d.Device));
                Assert.Equal(new[] { true, false, false }, found.Select(d => d.isTibbo));
                Assert.Equal(new[] { 0, 7, 8 }, found.Select(d => d.verFirm));
                Assert.Equal(new[] { 0, 33, 0 }, found.Select(d => d.numBuild));
                Assert.Equal("127.0.0.2", found[0].IP);

                // A device that no longer answers is gone after the next scan.
                replies = new[] { replies[2] };
                // The responder reads replies at each probe, so it now sends only NEW, and
                // StartList has cleared the earlier list.
                Assert.DoesNotContain(Scan(port), d => d.Device != "NEW");
                GenericComm.LanvotroNetPort.DeviceInfo info = null;
                Assert.False(port.GetDeviceInfo("1.2.3.4.5.6", ref info));
                Assert.True(port.GetDeviceInfo("1.2.3.4.5.8", ref info));
            }
            finally
            {
                Environment.SetEnvironmentVariable("PELRIVIO_BROADCAST", before);
                device.Close();
            }
        }
    }
}
