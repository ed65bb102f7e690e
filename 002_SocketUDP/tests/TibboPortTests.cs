using System;
using System.Net.NetworkInformation;
using System.Threading;
using CommLibrary;
using Xunit;

namespace CommLibrary.Tests
{
    /// <summary>
    /// Device-server set-up against the stand-in, with PELRIVIO_BROADCAST at 127.0.0.1.
    /// </summary>
    public class TibboPortTests
    {
        [Fact]
        public void ReadIPReportsTheDeviceSettings()
        {
            var port = new GenericComm.TibboPort();
            string ip = null, mask = null, gateway = null;
            var done = new ManualResetEventSlim();
            port.NewIP += (s, e) => ip = e.IP;
            port.NewSubnetMask += (s, e) => mask = e.SubnetMask;
            port.NewGatewayIP += (s, e) => gateway = e.GatewayIP;
            port.Completed += (s, e) => done.Set();
            port.StartReadIP(new PhysicalAddress(new byte[] { 0, 36, 119, 16, 32, 49 }));
            Assert.True(done.Wait(20000));
            Assert.Equal("127.0.0.1", ip);
            Assert.Equal("255.0.0.0", mask);
            Assert.Equal("127.0.0.254", gateway);
        }
    }
}
