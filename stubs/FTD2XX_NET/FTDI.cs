// STAND-IN for FTDI's FTD2XX_NET driver wrapper, which needs the Windows USB driver and a device.
// Only the members CommLibrary calls. The device list comes from the setting FTD2XX_DEVICES
// (environment), "serial=host:port;serial=host:port": each listed device carries its bytes over
// UDP to and from that endpoint (the instrument stand-in in stubs/Instrument).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace FTD2XX_NET
{
    public class FTDI
    {
        public enum FT_STATUS { FT_OK, FT_INVALID_HANDLE, FT_DEVICE_NOT_FOUND, FT_DEVICE_NOT_OPENED, FT_IO_ERROR, FT_OTHER_ERROR }
        public enum FT_STOP_BITS { FT_STOP_BITS_1 = 0, FT_STOP_BITS_2 = 2 }
        public enum FT_PARITY { FT_PARITY_NONE, FT_PARITY_ODD, FT_PARITY_EVEN, FT_PARITY_MARK, FT_PARITY_SPACE }

        public class FT_DEVICE_INFO_NODE
        {
            public string SerialNumber;
        }

        public class FT232R_EEPROM_STRUCTURE
        {
            public ushort MaxPower;
            public bool SelfPowered;
            public bool RIsD2XX;
            public string Description = "";
            public string SerialNumber = "";
        }

        public class FT232B_EEPROM_STRUCTURE
        {
            public ushort VendorID;
            public ushort ProductID;
        }

        public static string msgtext = "";

        public FT_STOP_BITS FT_Current_StopBits;
        public FT_PARITY FT_Current_Parity;
        public uint FT_Current_BaudRate;

        private static readonly Dictionary<string, FT232R_EEPROM_STRUCTURE> EepromR = new Dictionary<string, FT232R_EEPROM_STRUCTURE>();
        private static readonly Dictionary<string, FT232B_EEPROM_STRUCTURE> EepromB = new Dictionary<string, FT232B_EEPROM_STRUCTURE>();

        private UdpClient link;
        private string openSerial;
        private uint readTimeout = 1000;
        private readonly Queue<byte> received = new Queue<byte>();

        private static Dictionary<string, string> Listed()
        {
            var list = new Dictionary<string, string>();
            foreach (string item in (Environment.GetEnvironmentVariable("FTD2XX_DEVICES") ?? "").Split(';'))
            {
                int eq = item.IndexOf('=');
                if (eq > 0) list[item.Substring(0, eq).Trim()] = item.Substring(eq + 1).Trim();
            }
            return list;
        }

        private FT_STATUS Fail(FT_STATUS status, string text)
        {
            msgtext = text;
            return status;
        }

        /// <summary>
        /// Only SerialNumber is filled in this stub, unlike the driver's nodes, which also carry
        /// type, ID and description.
        /// </summary>
        public FT_STATUS GetDeviceList(FT_DEVICE_INFO_NODE[] devicelist)
        {
            int i = 0;
            foreach (string serial in Listed().Keys)
            {
                if (i >= devicelist.Length) break;
                devicelist[i++] = new FT_DEVICE_INFO_NODE { SerialNumber = serial };
            }
            for (; i < devicelist.Length; i++) devicelist[i] = null;
            return FT_STATUS.FT_OK;
        }

        /// <summary>
        /// Does nothing in this stub, unlike the driver, which rescans the USB bus.
        /// </summary>
        public FT_STATUS Rescan()
        {
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS OpenBySerialNumber(string serialnumber)
        {
            string endpoint;
            if (!Listed().TryGetValue(serialnumber, out endpoint))
                return Fail(FT_STATUS.FT_DEVICE_NOT_FOUND, "Device " + serialnumber + " not found");
            string[] parts = endpoint.Split(':');
            if (link != null) link.Close();
            link = new UdpClient();
            link.Connect(IPAddress.Parse(parts[0]), int.Parse(parts[1]));
            openSerial = serialnumber;
            received.Clear();
            return FT_STATUS.FT_OK;
        }

        public bool IsOpen { get { return link != null; } }

        /// <summary>
        /// WriteTimeout is ignored in this stub, and the read timeout is stored even when no device
        /// is open.
        /// </summary>
        public FT_STATUS SetTimeouts(uint ReadTimeout, uint WriteTimeout)
        {
            readTimeout = ReadTimeout;
            return IsOpen ? FT_STATUS.FT_OK : Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
        }

        public FT_STATUS Close()
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            link.Close();
            link = null;
            openSerial = null;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS Write(byte[] dataBuffer, int numBytesToWrite, out uint numBytesWritten)
        {
            numBytesWritten = 0;
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            try
            {
                numBytesWritten = (uint)link.Send(dataBuffer, numBytesToWrite);
            }
            catch (SocketException ex)
            {
                return Fail(FT_STATUS.FT_IO_ERROR, ex.Message);
            }
            return FT_STATUS.FT_OK;
        }

        /// <summary>
        /// Waits up to the read timeout for the bytes asked for and returns the count it got.
        /// </summary>
        public FT_STATUS Read(byte[] dataBuffer, uint numBytesToRead, out uint numBytesRead)
        {
            numBytesRead = 0;
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            var watch = Stopwatch.StartNew();
            while (received.Count < numBytesToRead && watch.ElapsedMilliseconds < readTimeout)
            {
                if (link.Available > 0)
                {
                    IPEndPoint from = null;
                    try
                    {
                        foreach (byte b in link.Receive(ref from)) received.Enqueue(b);
                    }
                    catch (SocketException) { }
                }
                else System.Threading.Thread.Sleep(1);
            }
            while (numBytesRead < numBytesToRead && received.Count > 0)
                dataBuffer[numBytesRead++] = received.Dequeue();
            return FT_STATUS.FT_OK;
        }

        /// <summary>
        /// purgemask is ignored in this stub, which always drops buffered received bytes and has
        /// nothing to purge on transmit, unlike the driver, which purges only the buffers named in
        /// the mask.
        /// </summary>
        public FT_STATUS Purge(uint purgemask)
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            received.Clear();
            IPEndPoint from = null;
            while (link.Available > 0) link.Receive(ref from);
            return FT_STATUS.FT_OK;
        }

        /// <summary>
        /// In this stub, EEPROM contents live only in process memory, keyed by serial number, not
        /// on a chip; an FT232R entry that was never written reads back empty, with the open serial
        /// as SerialNumber.
        /// </summary>
        public FT_STATUS ReadFT232REEPROM(FT232R_EEPROM_STRUCTURE ee232r)
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            FT232R_EEPROM_STRUCTURE kept;
            if (!EepromR.TryGetValue(openSerial, out kept)) kept = new FT232R_EEPROM_STRUCTURE { SerialNumber = openSerial };
            ee232r.MaxPower = kept.MaxPower;
            ee232r.SelfPowered = kept.SelfPowered;
            ee232r.RIsD2XX = kept.RIsD2XX;
            ee232r.Description = kept.Description;
            ee232r.SerialNumber = kept.SerialNumber;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS WriteFT232REEPROM(FT232R_EEPROM_STRUCTURE ee232r)
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            EepromR[openSerial] = new FT232R_EEPROM_STRUCTURE { MaxPower = ee232r.MaxPower, SelfPowered = ee232r.SelfPowered, RIsD2XX = ee232r.RIsD2XX, Description = ee232r.Description, SerialNumber = ee232r.SerialNumber };
            return FT_STATUS.FT_OK;
        }

        /// <summary>
        /// An FT232B entry that was never written leaves the caller's fields as they were.
        /// </summary>
        public FT_STATUS ReadFT232BEEPROM(FT232B_EEPROM_STRUCTURE ee232b)
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            FT232B_EEPROM_STRUCTURE kept;
            if (EepromB.TryGetValue(openSerial, out kept))
            {
                ee232b.VendorID = kept.VendorID;
                ee232b.ProductID = kept.ProductID;
            }
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS WriteFT232BEEPROM(FT232B_EEPROM_STRUCTURE ee232b)
        {
            if (link == null) return Fail(FT_STATUS.FT_DEVICE_NOT_OPENED, "Device not open");
            EepromB[openSerial] = new FT232B_EEPROM_STRUCTURE { VendorID = ee232b.VendorID, ProductID = ee232b.ProductID };
            return FT_STATUS.FT_OK;
        }
    }
}
