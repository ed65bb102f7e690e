/*
 * Drives a device through event callbacks: reads its IP, subnet mask and gateway, writes new
 * values, reads them back, and restores the defaults in finally blocks so every test starts from
 * the same settings. Each wait rests on a ManualResetEventSlim that the Completed handler sets.
 * Other tests check which interfaces broadcasting accepts, and how SocketUDP times out and
 * replaces its socket.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Threading;
using CallaNo.Comm;
using CommLibrary;
using Xunit;

namespace CommLibrary.Tests
{
    /// <summary>
    /// Device-server set-up against the stand-in (PELRIVIO_BROADCAST at 127.0.0.1), and the
    /// sockets it rests on.
    /// </summary>
    public class TibboPortTests
    {
        /// <summary>
        /// Fixed hardware address that every read and setup call here targets.
        /// </summary>
        private static readonly PhysicalAddress Tro2 = new PhysicalAddress(new byte[] { 0, 36, 119, 16, 32, 49 });

        /// <summary>
        /// Handlers are attached before StartReadIP so no event can arrive unobserved; any value
        /// whose event never fires stays null in the returned array.
        /// </summary>
        private static string[] ReadSettings()
        {
            var port = new GenericComm.TibboPort();
            string ip = null, mask = null, gateway = null;
            var done = new ManualResetEventSlim();
            port.NewIP += (s, e) => ip = e.IP;
            port.NewSubnetMask += (s, e) => mask = e.SubnetMask;
            port.NewGatewayIP += (s, e) => gateway = e.GatewayIP;
            port.Completed += (s, e) => done.Set();
            port.StartReadIP(Tro2);
            Assert.True(done.Wait(20000));
            return new[] { ip, mask, gateway };
        }

        /// <summary>
        /// Fails the test if Completed is not raised within 30 s.
        /// </summary>
        private static void Setup(string ip, string mask, string gateway)
        {
            var port = new GenericComm.TibboPort();
            var done = new ManualResetEventSlim();
            port.Completed += (s, e) => done.Set();
            port.StartSetupPort(Tro2, ip, mask, gateway, "Z.Q.K.", "TRO2");
            Assert.True(done.Wait(30000));
        }

        [Fact]
        public void SettingsAreReadWrittenAndReadAgain()
        {
            // Expects the defaults that the finally blocks below put back.
            Assert.Equal(new[] { "127.0.0.1", "255.0.0.0", "127.0.0.254" }, ReadSettings());
            try
            {
                Setup("127.0.0.1", "255.255.0.0", "127.0.0.253");
                Assert.Equal(new[] { "127.0.0.1", "255.255.0.0", "127.0.0.253" }, ReadSettings());
            }
            finally
            {
                // Runs even when an assertion above fails, so later tests still read the defaults.
                Setup("127.0.0.1", "255.0.0.0", "127.0.0.254");
            }
        }

        [Fact]
        public void SetupStartedByTheCompletedHandlerRuns()
        {
            var port = new GenericComm.TibboPort();
            var done = new ManualResetEventSlim();
            int completed = 0;
            // The first Completed comes from the read and starts a setup from inside the handler;
            // the second, from that setup, releases the wait.
            port.Completed += (s, e) =>
            {
                if (++completed == 1) port.StartSetupPort(Tro2, "127.0.0.1", "255.255.0.0", "127.0.0.252", "Z.Q.K.", "TRO2");
                else done.Set();
            };
            port.StartReadIP(Tro2);
            try
            {
                // Allows time for both the read and the setup.
                Assert.True(done.Wait(40000));
                Assert.Equal(new[] { "127.0.0.1", "255.255.0.0", "127.0.0.252" }, ReadSettings());
            }
            finally
            {
                Setup("127.0.0.1", "255.0.0.0", "127.0.0.254");
            }
        }

        [Fact]
        public void StoppedReadOfAnAbsentDeviceCompletesAfterTheWait()
        {
            var port = new GenericComm.TibboPort();
            var done = new ManualResetEventSlim();
            bool answered = false;
            port.NewIP += (s, e) => answered = true;
            port.Completed += (s, e) => done.Set();
            var watch = Stopwatch.StartNew();
            // No device is expected at this address; StopList follows at once, yet Completed must
            // still come, no sooner than 3 s, with no NewIP and Running false.
            port.StartReadIP(new PhysicalAddress(new byte[] { 9, 9, 9, 9, 9, 9 }));
            port.StopList();
            Assert.True(done.Wait(10000));
            Assert.True(watch.ElapsedMilliseconds >= 3000);
            Assert.False(answered);
            Assert.False(port.Running);
        }

        [Fact]
        public void BroadcastUsesUpIPv4InterfacesOtherThanLoopback()
        {
            foreach (var nic in NetworkInterface.GetAllNetworkInterfaces())
                foreach (var address in nic.GetIPProperties().UnicastAddresses)
                {
                    bool usable = nic.OperationalStatus == OperationalStatus.Up && nic.NetworkInterfaceType != NetworkInterfaceType.Loopback
                                  && address.Address.AddressFamily == AddressFamily.InterNetwork;
                    // Expects TestBroadcast to accept an address only when its interface is up,
                    // not loopback, supports multicast, and the address is IPv4.
                    Assert.Equal(usable && nic.SupportsMulticast, ClientUdpBroadcast.TestBroadcast(nic, address));
                }
            Assert.True(new ClientUdpBroadcast().CollegaPrimaInterfacciaDiRete());
        }

        [Fact]
        public void ReadsTimeOutWhenNothingAnswers()
        {
            // With 300 ms, ReadByte's first Receive waits about 300 ms; if the stopwatch has not
            // yet passed 300, a second Receive runs, hence the 2000 ms upper bound.
            var socket = new SocketUDP.SocketUDP { ReadTimeout = 300 };
            socket.Connect(IPAddress.Loopback, 1009);
            // One byte to port 1009; the test expects no reply.
            socket.Send(new byte[] { 0 }, 1);
            var watch = Stopwatch.StartNew();
            Assert.Throws<TimeoutException>(() => socket.ReadByte());
            Assert.InRange(watch.ElapsedMilliseconds, 300, 2000);
            // Runs on the socket that the previous timeout created, and times out the same way.
            Assert.Throws<TimeoutException>(() => socket.ReadBytes(new byte[4], 4));
            socket.Close();
            // Close sets the socket to null, which is what IsOpen tests.
            Assert.False(socket.IsOpen);
        }

        [Fact]
        public void SocketReplacedAfterATimeoutStillBroadcasts()
        {
            // The 2 s receive timeout makes a lost datagram fail the test instead of hanging it.
            var listener = new UdpClient(new IPEndPoint(IPAddress.Any, 0)) { Client = { ReceiveTimeout = 2000 } };
            var socket = new SocketUDP.SocketUDP { ReadTimeout = 300 };
            // A broadcast address, so the send works only if broadcasting is enabled on the
            // socket.
            socket.Connect(IPAddress.Parse("127.255.255.255"), ((IPEndPoint)listener.Client.LocalEndPoint).Port);
            try
            {
                // The timeout replaces the socket, so the send below checks that the new socket
                // also allows broadcasts.
                Assert.Throws<TimeoutException>(() => socket.ReadByte());
                socket.Send(new byte[] { 7 }, 1);
                IPEndPoint from = null;
                Assert.Equal(new byte[] { 7 }, listener.Receive(ref from));
            }
            finally
            {
                socket.Close();
                listener.Close();
            }
        }
    }
}
