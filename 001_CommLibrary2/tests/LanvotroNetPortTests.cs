using System.Collections.Generic;
using System.Threading;
using CommLibrary2;
using Xunit;

namespace CommLibrary2.Tests
{
    /// <summary>
    /// Discovery against the device-server stand-in, with PELRIVIO_BROADCAST at 127.0.0.1.
    /// </summary>
    public class LanvotroNetPortTests
    {
        [Fact]
        public void ScanListsEveryDeviceServerOnce()
        {
            var port = new GenericComm.LanvotroNetPort();
            var found = new List<GenericComm.LanvotroNetPort.DeviceInfo>();
            var done = new ManualResetEventSlim();
            port.NewDevice += (s, e) => { lock (found) found.Add(e); };
            port.Completed += (s, e) => done.Set();
            port.StartList();
            Assert.True(done.Wait(10000));
            Assert.Equal(new[] { "TRO2", "TROA" }, found.ConvertAll(d => d.Device).ToArray().OrderBy());
            GenericComm.LanvotroNetPort.DeviceInfo info = null;
            Assert.True(port.GetDeviceInfo("0.36.119.16.32.48", ref info));
            Assert.Equal("127.0.0.1", info.IP);
            Assert.Equal("TROA", info.Device);
        }
    }

    static class Sorting
    {
        public static string[] OrderBy(this string[] items)
        {
            System.Array.Sort(items);
            return items;
        }
    }
}
