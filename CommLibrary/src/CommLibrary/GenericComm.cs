/*
 * Gives one byte-level read and write interface over three transports: a System.IO.Ports serial
 * port, an FTDI USB device opened by serial number through FTD2XX_NET, or a SocketUDP connection.
 * It also adds two UDP broadcast discovery clients for networked device servers. GenericComm
 * records in TipoComm which transport the last Open, OpenUSB or Connect chose, and every read,
 * write, discard and close switches on that value, so one of those calls must come first and Close
 * returns the object to the unopened state. TibboPort runs a timer-driven state machine that
 * broadcasts short ASCII commands, parses slash-separated replies into DeviceInfo entries and
 * reports each step through events; it can list devices, read one device's network settings or
 * write new ones. LanvotroNetPort runs a lighter timer loop that only probes and lists devices,
 * one network interface after another, while the event-argument classes and the StopBits and
 * Parity enums are shared by these types.
 */
using FTD2XX_NET;
using CallaNo.Comm;
using SocketUDP;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.IO.Ports;
using System.Net;
using System.Net.NetworkInformation;
using System.Text;
using System.Timers;

namespace CommLibrary
{
    /// <summary>
    /// Holds at most one active transport at a time; each transport field is set by its own open
    /// call and read only through the TipoComm switch, so a field left from an earlier transport is
    /// ignored once another one is opened.
    /// </summary>
    public class GenericComm
    {
        /// <summary>
        /// tipoNONE is the state before any open and after Close: then every read, write and
        /// discard method throws, IsOpen returns false and Close does nothing.
        /// </summary>
        private enum tipoporta
        {
            tipoNONE,
            tipoRS,
            tipoUSB,
            tipoETH,
        }

        private System.IO.Ports.SerialPort Comm1;
        private UsbPort USB;
        private SocketUDP.SocketUDP Socket1 = null;
        private tipoporta TipoComm;
        /// <summary>
        /// Kept apart from any port so it can be set before opening; Open copies it into the serial
        /// port and OpenUSB copies it only when it is positive. It starts at 0.
        /// </summary>
        private int _ReadTimeout;

        /// <summary>
        /// Builds a new SerialPort on every call with RTS raised and the given line settings; the
        /// enum casts rely on the StopBits and Parity enums below sharing the System.IO.Ports
        /// values. SerialPort.Open throws if the port name does not exist or is already in use.
        /// </summary>
        public void Open(string PortName, int BaudRate, int DataBits = 8, StopBits StopBits = StopBits.One, Parity Parity = Parity.None)
        {
            TipoComm = tipoporta.tipoRS;
            Comm1 = new System.IO.Ports.SerialPort();
            Comm1.RtsEnable = true;
            Comm1.PortName = PortName;
            Comm1.BaudRate = BaudRate;
            Comm1.DataBits = DataBits;
            Comm1.StopBits = (System.IO.Ports.StopBits)StopBits;
            Comm1.Parity = (System.IO.Ports.Parity)Parity;
            Comm1.ReadTimeout = _ReadTimeout;
            Comm1.Open();
        }
        /// <summary>
        /// Selects the device by its FTDI serial number rather than a port name. With _ReadTimeout
        /// at 0 the UsbPort default of 1000 ms stays in force; setting ReadTimeout to 250 before
        /// OpenUSB gives a 250 ms device read timeout.
        /// </summary>
        public void OpenUSB(string SerialNumber, uint BaudRate, int DataBits = 8, StopBits StopBits = StopBits.One, Parity Parity = Parity.None)
        {
            TipoComm = tipoporta.tipoUSB;
            USB = new UsbPort();
            USB.RtsEnable = true;
            USB.BaudRate = BaudRate;
            USB.DataBits = DataBits;
            USB.StopBits = (System.IO.Ports.StopBits)StopBits;
            USB.Parity = (System.IO.Ports.Parity)Parity;
            if (_ReadTimeout > 0) USB.ReadTimeout = (uint)_ReadTimeout;
            USB.Open(SerialNumber);
        }
        /// <summary>
        /// Creates a fresh SocketUDP on each call without passing _ReadTimeout; the ReadTimeout
        /// setter below is the only place that sets Socket1.ReadTimeout.
        /// </summary>
        public void Connect(IPAddress IP, int Port)
        {
            TipoComm = tipoporta.tipoETH;
            Socket1 = new SocketUDP.SocketUDP();
            Socket1.Connect(IP, Port);
        }
        /// <summary>
        /// Closes whichever transport TipoComm names and then resets it to tipoNONE, so a second
        /// Close does nothing.
        /// </summary>
        public void Close()
        {
            switch (TipoComm)
            {
                case tipoporta.tipoRS: Comm1.Close(); break;
                case tipoporta.tipoUSB: USB.Close(); break;
                case tipoporta.tipoETH: Socket1.Close(); break;
            }
            TipoComm = tipoporta.tipoNONE;
        }
        /// <summary>
        /// Reports the live state of the current transport; after Close it returns false through
        /// the default case even though the old transport object still exists.
        /// </summary>
        public bool IsOpen
        {
            get
            {
                switch (TipoComm)
                {
                    case tipoporta.tipoRS: return Comm1.IsOpen;
                    case tipoporta.tipoUSB: return USB.IsOpen;
                    case tipoporta.tipoETH: return Socket1.IsOpen;
                    default: return false;
                }
            }
        }
        public int ReadTimeout
        {
            get { return _ReadTimeout; }
            set
            {
                _ReadTimeout = value;
                // An open port takes the new value at once.
                if (TipoComm == tipoporta.tipoRS) Comm1.ReadTimeout = value;
                // A USB port receives the value only inside OpenUSB, so for USB a new value
                // applies from the next OpenUSB on.
                if (TipoComm == tipoporta.tipoETH) Socket1.ReadTimeout = value;
            }
        }

        /// <summary>
        /// Reads exactly one byte from the active transport, waiting as that transport's own read
        /// timeout allows; with nothing open it throws.
        /// </summary>
        public byte ReadByte()
        {
            switch (TipoComm)
            {
                case tipoporta.tipoRS: return (byte)Comm1.ReadByte();
                case tipoporta.tipoUSB: return USB.ReadByte();
                case tipoporta.tipoETH: return Socket1.ReadByte();
                default: throw new Exception("ReadByte in CommLib Exception");
            }
        }

        public void ReadBytes(byte[] buffer, int count)
        {
            switch (TipoComm)
            {
                // SerialPort.Read may return fewer bytes than asked, so the loop keeps reading at
                // the advancing offset until count bytes are in: with count 10 and a first Read of
                // 4, the next call asks for 6 at offset 4. Each Read waits at most ReadTimeout for
                // at least one byte and otherwise throws TimeoutException, which ends the loop.
                case tipoporta.tipoRS: for (int letti = 0; letti < count; ) letti += Comm1.Read(buffer, letti, count - letti); break;
                // The USB and UDP paths must fill the whole count in one call; UsbPort.ReadBytes
                // throws when fewer bytes arrive.
                case tipoporta.tipoUSB: USB.ReadBytes(buffer, count); break;
                case tipoporta.tipoETH: Socket1.ReadBytes(buffer, count); break;
                default: throw new Exception("Port Type not supported");
            }
        }
        public void WriteByte(byte dato)
        {
            // Wrapped in a one-element array because all three transports write from a buffer.
            byte[] buffer = new byte[1] { dato };
            switch (TipoComm)
            {
                case tipoporta.tipoRS: Comm1.Write(buffer, 0, 1); break;
                case tipoporta.tipoUSB: USB.Write(buffer, 1); break;
                case tipoporta.tipoETH: Socket1.Send(buffer, 1); break;
                default: throw new Exception("Port Type not supported"); ;
            }
        }
        /// <summary>
        /// Sends the first count bytes of buffer starting at index 0, so count must not exceed
        /// buffer.Length.
        /// </summary>
        public void WriteBytes(byte[] buffer, int count)
        {
            switch (TipoComm)
            {
                case tipoporta.tipoRS: Comm1.Write(buffer, 0, count); break;
                case tipoporta.tipoUSB: USB.Write(buffer, count); break;
                case tipoporta.tipoETH: Socket1.Send(buffer, count); break;
                default: throw new Exception("Port Type not supported"); ;
            }
        }

        /// <summary>
        /// Drops received data not yet read on the current transport; like the other I/O methods it
        /// throws when nothing is open.
        /// </summary>
        public void DiscardInBuffer()
        {
            switch (TipoComm)
            {
                case tipoporta.tipoRS: Comm1.DiscardInBuffer(); break;
                case tipoporta.tipoUSB: USB.DiscardInBuffer(); break;
                case tipoporta.tipoETH: Socket1.DiscardInBuffer(); break;
                default: throw new Exception("Port Type not supported"); ;
            }
        }

        /// <summary>
        /// Wraps the FTD2XX_NET FTDI class: each call checks the returned FT_STATUS and turns
        /// anything but FT_OK into an exception carrying FTDI.msgtext, and reads or writes that
        /// move fewer bytes than asked throw a time-out exception. Line settings are public fields
        /// that are read only when Open runs.
        /// </summary>
        public class UsbPort
        {
            /// <summary>
            /// Static, so every UsbPort instance and the static Scan and Rescan share one FTDI
            /// object and whatever device it has open; opening through one instance affects all the
            /// others.
            /// </summary>
            private static FTDI Ftdi = new FTDI();
            /// <summary>
            /// Filled by Scan and returned as is by Devices; it is empty until the first successful
            /// Scan and unchanged when a Scan fails.
            /// </summary>
            static private string[] listSN = new string[0];

            public static string[] Devices
            {
                get { return listSN; }
            }

            /// <summary>
            /// Defaults used when the caller sets nothing; GenericComm.OpenUSB overwrites BaudRate,
            /// DataBits, StopBits, Parity and RtsEnable, and ReadTimeout only when positive.
            /// </summary>
            public uint BaudRate = 9600;
			public int DataBits = 8;
			public System.IO.Ports.StopBits StopBits = System.IO.Ports.StopBits.One;
            public System.IO.Ports.Parity Parity = System.IO.Ports.Parity.None;
            public string Description = "";
            public string Manufaturer = "Vendor";
            public string ManufaturerID = "MR";
            /// <summary>
            /// Milliseconds; Open passes it to SetTimeouts as the read timeout together with a
            /// fixed 1000 ms write timeout.
            /// </summary>
            public uint ReadTimeout = 1000;
			public bool RtsEnable = false;

            /// <summary>
            /// Maps the System.IO.Ports settings onto FTDI values and stores them on the shared
            /// object, then opens the device by serial number and sets the timeouts. Only one or
            /// two stop bits are accepted, and any other value throws before the device is touched;
            /// all five Parity values have a mapping.
            /// </summary>
            public void Open(string SerialNumber)
            {
                switch (StopBits)
                {
                    case System.IO.Ports.StopBits.One: Ftdi.FT_Current_StopBits = FTDI.FT_STOP_BITS.FT_STOP_BITS_1; break;
                    case System.IO.Ports.StopBits.Two: Ftdi.FT_Current_StopBits = FTDI.FT_STOP_BITS.FT_STOP_BITS_2; break;
                    default: throw new Exception("Stop Bits number not supported");
                }
                switch (Parity)
                {
                    case System.IO.Ports.Parity.Even: Ftdi.FT_Current_Parity = FTDI.FT_PARITY.FT_PARITY_EVEN; break;
                    case System.IO.Ports.Parity.Mark: Ftdi.FT_Current_Parity = FTDI.FT_PARITY.FT_PARITY_MARK; break;
                    case System.IO.Ports.Parity.None: Ftdi.FT_Current_Parity = FTDI.FT_PARITY.FT_PARITY_NONE; break;
                    case System.IO.Ports.Parity.Odd: Ftdi.FT_Current_Parity = FTDI.FT_PARITY.FT_PARITY_ODD; break;
                    case System.IO.Ports.Parity.Space: Ftdi.FT_Current_Parity = FTDI.FT_PARITY.FT_PARITY_SPACE; break;
                    default: throw new Exception("Parity mode not supported");
                }
                Ftdi.FT_Current_BaudRate = BaudRate;
                // Throws with FTDI.msgtext when no attached device with this serial number can be
                // opened.
                if (Ftdi.OpenBySerialNumber(SerialNumber) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
                // Timeouts are set after opening because they apply to the open device; a failure
                // here throws while the device stays open.
                if (Ftdi.SetTimeouts(ReadTimeout, 1000) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
            }
            public void Close()
            {
                if (Ftdi.Close() != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
            }
            public bool IsOpen { get { return Ftdi.IsOpen; } }

            /// <summary>
            /// Asks the driver for one byte; if the read timeout passes first the driver call still
            /// succeeds but with count 0, which this method turns into the time-out exception.
            /// </summary>
            public byte ReadByte()
            {
                byte[] buffer = new byte[1] { 0 };
                UInt32 count;
                if (Ftdi.Read(buffer, 1, out count) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
                if (count != 1) throw new Exception("Usb Read Byte Time Out");
                return buffer[0];
            }
            /// <summary>
            /// Reads count bytes into the start of buffer in a single driver call; with count 8 and
            /// only 5 bytes arriving within ReadTimeout, txCount is 5 and the method throws.
            /// </summary>
            public void ReadBytes(byte[] buffer, int count)
            {
                UInt32 txCount;
                if (Ftdi.Read(buffer, (UInt32)count, out txCount) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
                if (txCount != count) { throw new Exception("Usb Read Bytes Time Out"); }
            }
            /// <summary>
            /// Writes the first count bytes and throws if the driver reports fewer sent, for
            /// instance when the 1000 ms write timeout set in Open runs out.
            /// </summary>
            public void Write(byte[] buffer, int count)
            {
                UInt32 txCount;
                if (Ftdi.Write(buffer, count, out txCount) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
                if (txCount != count) { throw new Exception("Usb Write Bytes Time Out"); }
            }
            /// <summary>
            /// Purges through the shared FTDI object with mask 1; any status other than FT_OK
            /// throws.
            /// </summary>
            public void DiscardInBuffer()
            {
                if (Ftdi.Purge(1) != FTDI.FT_STATUS.FT_OK) { throw new Exception(FTDI.msgtext); }
            }

            /// <summary>
            /// Static pass-through to FTDI.Rescan on the shared object; its returned status is not
            /// checked.
            /// </summary>
            public static void Rescan()
            {
                Ftdi.Rescan();
            }

            /// <summary>
            /// Fills a fixed table of 127 nodes, counts the leading non-null entries and copies
            /// their serial numbers into listSN. With two attached devices entries 0 and 1 are
            /// filled, entry 2 is null, and listSN gets two strings. When GetDeviceList fails it
            /// returns false and leaves listSN untouched.
            /// </summary>
            public static bool Scan()
            {
                FTDI.FT_DEVICE_INFO_NODE[] List = new FTDI.FT_DEVICE_INFO_NODE[127];

                bool status = Ftdi.GetDeviceList(List) == FTDI.FT_STATUS.FT_OK;
                if (status)
                {
                    int num_N;
                    // Stops at the first empty slot, so num_N ends as the device count, or 127
                    // when the table is full.
                    for (num_N = 0; num_N < List.Count(); num_N++)
                        if (List[num_N] == null) break;
                    listSN = new string[num_N];
                    for (num_N = 0; num_N < listSN.Count(); num_N++)
                        listSN[num_N] = List[num_N].SerialNumber;
                }
                return status;
            }
            /// <summary>
            /// Read-modify-write of the FT232R EEPROM of the device the shared FTDI object has
            /// open, so Open must come first; fields not assigned here keep the values read from
            /// the chip.
            /// </summary>
            public void Program_EEPROM(string serialNumber, string description)
            {
                FTDI.FT232R_EEPROM_STRUCTURE eeData = new FTDI.FT232R_EEPROM_STRUCTURE();
                if (Ftdi.ReadFT232REEPROM(eeData) != FTDI.FT_STATUS.FT_OK) throw new Exception(FTDI.msgtext);
                // MaxPower, SelfPowered and RIsD2XX get the same fixed values on every call,
                // whatever the caller passes.
                eeData.MaxPower = 10;
                eeData.SelfPowered = true;
                eeData.RIsD2XX = true;
                eeData.Description = description;
                eeData.SerialNumber = serialNumber;
                if (Ftdi.WriteFT232REEPROM(eeData) != FTDI.FT_STATUS.FT_OK) throw new Exception(FTDI.msgtext);
            }
            /// <summary>
            /// Same read-modify-write pattern for an FT232B EEPROM on the open device: only
            /// VendorID and ProductID change, and all other fields are written back as read.
            /// </summary>
            public void Rewrite_ID_FT232B()
            {
                FTDI.FT232B_EEPROM_STRUCTURE eeData = new FTDI.FT232B_EEPROM_STRUCTURE();
                if (Ftdi.ReadFT232BEEPROM(eeData) != FTDI.FT_STATUS.FT_OK) throw new Exception(FTDI.msgtext);
                eeData.VendorID = 1027;  //0x403
                eeData.ProductID = 24577; //0x6001
                if (Ftdi.WriteFT232BEEPROM(eeData) != FTDI.FT_STATUS.FT_OK) throw new Exception(FTDI.msgtext);
            }

        }

        /// <summary>
        /// Immutable payload for a newly found device; the values are set once in the constructor
        /// and are read-only to handlers.
        /// </summary>
        public class NewPortEventArgs
        {
            public string MAC { get; private set; }
            public string Owner { get; private set; }
            public string Device { get; private set; }
            public NewPortEventArgs(string IndirizzoMAC, string Prop, string Dev)
            {
                MAC = IndirizzoMAC;
                Owner = Prop;
                Device = Dev;
            }
        }
        public class NewIPEventArgs
        {
            public string MAC { get; private set; }
            public string IP { get; private set; }
            public NewIPEventArgs(string MACaddress, string IPaddress)
            {
                MAC = MACaddress;
                IP = IPaddress;
            }
        }
        public class NewSubnetMaskEventArgs
        {
            public string MAC { get; private set; }
            public string SubnetMask { get; private set; }
            public NewSubnetMaskEventArgs(string MACaddress, string SubnetMask1)
            {
                MAC = MACaddress;
                SubnetMask = SubnetMask1;
            }
        }
        public class NewGatewayIPEventArgs
        {
            public string MAC { get; private set; }
            public string GatewayIP { get; private set; }
            public NewGatewayIPEventArgs(string MACaddress, string GatewayIP1)
            {
                MAC = MACaddress;
                GatewayIP = GatewayIP1;
            }
        }
        /// <summary>
        /// Port is text: TibboPort reports the fixed text 1001 when a device is first found.
        /// </summary>
        public class NewPortNumberEventArgs
        {
            public string MAC { get; private set; }
            public string Port { get; private set; }
            public NewPortNumberEventArgs(string MACaddress, string PortNumber)
            {
                MAC = MACaddress;
                Port = PortNumber;
            }
        }
        /// <summary>
        /// In TibboPort, Code carries the first byte of the rejecting reply, so a handler can tell
        /// which reply letter arrived.
        /// </summary>
        public class NewErrorEventArgs
        {
            public string MAC { get; private set; }
            public string Descr { get; private set; }
            public int Code { get; private set; }
            public NewErrorEventArgs(string MACaddress, string Error, int ErrCode)
            {
                MAC = MACaddress;
                Descr = Error;
                Code = ErrCode;
            }
        }

        /// <summary>
        /// Drives one operation at a time on a 400 ms one-shot timer. The public Start methods set
        /// Request and the first phase in FaseElenco, StartComm sends that phase's command and
        /// starts the timer, and each Timer1_Tick reads at most one reply, advances FaseElenco and
        /// sends the next command through Interroga. Three counters pace it: Attesa delays the next
        /// send by whole ticks, ContaTick measures silence against the 1 s listen limit and the 3 s
        /// answer limit, and Indice walks Devices during a listing. StopComm ends every operation
        /// and raises Completed.
        /// </summary>
        public class TibboPort
        {
            public delegate void NewPortEventHandler(object sender, NewPortEventArgs e);
            public delegate void NewIPEventHandler(object sender, NewIPEventArgs e);
            public delegate void NewSubnetMaskEventHandler(object sender, NewSubnetMaskEventArgs e);
            public delegate void NewGatewayIPEventHandler(object sender, NewGatewayIPEventArgs e);
            public delegate void NewPortNumberEventHandler(object sender, NewPortNumberEventArgs e);
            public delegate void NewErrorEventHandler(object sender, NewErrorEventArgs e);

            public event NewPortEventHandler NewPort;
            public event NewIPEventHandler NewIP;
            public event NewSubnetMaskEventHandler NewSubnetMask;
            public event NewGatewayIPEventHandler NewGatewayIP;
            public event NewPortNumberEventHandler NewPortNumber;
            public event NewErrorEventHandler WrongData;
            public event NewErrorEventHandler NewError;
            public event EventHandler Completed;
            public event EventHandler EndScanning;
            public event EventHandler StartScanning;

            /// <summary>
            /// Cleared only by StartList, so StartReadIP and StartSetupPort leave earlier results
            /// in place.
            /// </summary>
            public List<DeviceInfo> Devices { get; private set; }
            /// <summary>
            /// Holds the type letter of the last new device or of the last 'B' reply;
            /// StartSetupPort clears it to an empty string.
            /// </summary>
            public string InterfaceType { get; private set; }
            /// <summary>
            /// True from StartComm until StopComm; Timer1_Tick restarts the timer only while it
            /// holds.
            /// </summary>
            public bool Running { get; private set; }

            /// <summary>
            /// Where device-server commands go: the setting PELRIVIO_BROADCAST (environment), by
            /// default 255.255.255.255.
            /// </summary>
            public static IPAddress BroadcastAddress
            {
                // Parsed again on every access, so a change of the variable takes effect at the
                // next send; an unparsable value throws FormatException, which StartList passes to
                // its caller and Interroga swallows, so no command is sent.
                get { return IPAddress.Parse(Environment.GetEnvironmentVariable("PELRIVIO_BROADCAST") ?? "255.255.255.255"); }
            }

            /// <summary>
            /// Linear search by the MAC text as the device reported it; Info is left unchanged when
            /// nothing matches, so the result must be checked.
            /// </summary>
            public bool GetDeviceInfo(string MAC, ref DeviceInfo Info)
            {
                foreach (DeviceInfo dev in Devices)
                {
                    if (Equals(dev.mac, MAC))
                    {
                        Info = dev;
                        return true;
                    }
                }
                return false;
            }
            /// <summary>
            /// Ignores a MAC already in Devices, so repeated replies during the X/Y rounds add each
            /// device once. A new device is stored and announced by NewPort, then NewIP with the
            /// sender's address, then NewPortNumber with the fixed text 1001, in that order.
            /// </summary>
            private void AddNewDevice(string MAC, string IP, string Type, string Owner, string Device, int verFirm, int verBuild, int Hardware)
            {
                bool found = false;
                foreach (var dev in Devices)
                {
                    if (Equals(dev.mac, MAC)) found = true;
                }
                if (!found)
                {
                    var NewDev = new DeviceInfo(MAC, IP, Type, Owner, Device, verFirm, verBuild, Hardware);
                    Devices.Add(NewDev);

                    InterfaceType = Type;
                    RaiseNewDevice(MAC, Owner, Device);
                    RaiseNewIP(MAC, IP);
                    RaiseNewPortNumber(MAC, 1001.ToString());
                }
            }
 
            /// <summary>
            /// SocketTX_ is only connected to the broadcast address in StartList; every command
            /// goes out and every reply comes in through SocketTX.
            /// </summary>
            private SocketUDP.SocketUDP SocketTX_ = new SocketUDP.SocketUDP();
            private ClientUdpBroadcast SocketTX = new ClientUdpBroadcast();
            /// <summary>
            /// One-shot timer (AutoReset is false) that is restarted at the end of each tick, so
            /// ticks never overlap and a slow tick delays the next one.
            /// </summary>
            private Timer Timer1 = new Timer();
            /// <summary>
            /// Each value names the command just sent or about to be sent: the _1di3 to _3di3 X and
            /// Y pairs and ECHO belong to listing; W, L, the G phases and O to reading one device;
            /// A, W, L, the S phases and O to setup.
            /// </summary>
            private enum FaseComm
            {
                idle,
                cmdX_1di3,
                cmdY_1di3,
                cmdX_2di3,
                cmdY_2di3,
                cmdX_3di3,
                cmdY_3di3,
                cmdX_aIP,
                cmdY_aIP,
                cmdECHO,
                cmdW,
                cmdL,
                cmdGIP,
                cmdGNM,
                cmdGGI,
                cmdGPN,
                cmdO,
                cmdA,
                cmdSON,
                cmdSNM,
                cmdSGI,
                cmdSDN,
                cmdSBR,
                cmdSSI,
                cmdSDCA,
                cmdSRC,
                cmdSDS,
            };
            /// <summary>
            /// Current phase; while it is idle, Timer1_Tick neither counts toward a timeout nor
            /// sends anything.
            /// </summary>
            private FaseComm FaseElenco = FaseComm.idle;
            /// <summary>
            /// Request selects the branch at each shared phase: List walks all devices, GetIP and
            /// SetupIP work on SelectedMAC and retry on the next network interface after a missed
            /// answer, and Close ends the operation at the next step that checks it.
            /// </summary>
            private enum TipoRichiesta { List, GetIP, SetupIP, Close };
            private TipoRichiesta Request = TipoRichiesta.Close;

            /// <summary>
            /// Holds the dotted decimal form from ConvertMacInTibboStyle, or the text a device
            /// reported; Interroga overwrites it whenever it sends W.
            /// </summary>
            private string SelectedMAC;
            /// <summary>
            /// Setup values are held between ticks because each one is sent in a later phase than
            /// the one that starts setup.
            /// </summary>
            private string DeviceSetup;
            private string OwnerSetup;
            private string IPSetup;
            private string MaskSetup;
            private string GatewaySetup;
            /// <summary>
            /// Versions parsed from the latest 'B' reply with enough fields; they fall back to 0
            /// when that reply has only six or seven fields.
            /// </summary>
            private int VersioneFirm = 0;
            private int VersioneBuild = 0;
            private int TipoHardware = 0;
            /// <summary>
            /// ContaTick counts silent ticks since the last send, Indice is the position in Devices
            /// during a listing, and Attesa is the number of ticks still to wait before a delayed
            /// send, with 0 meaning none is pending.
            /// </summary>
            private int ContaTick;
            private int Indice;
            private int Attesa = 0;

            /// <summary>
            /// Subscribes the tick handler once; the timer itself is configured and started only in
            /// StartComm.
            /// </summary>
            public TibboPort()
            {
                Devices = new List<DeviceInfo>();
                Timer1.Elapsed += Timer1_Tick;
            }
            /// <summary>
            /// Clears earlier results, raises StartScanning, connects both sockets and begins at
            /// the first X phase; from there Interroga and the tick chain the three X/Y rounds,
            /// ECHO and the per-device queries without further calls. Running is not checked, so a
            /// call during another operation restarts the state machine in the listing phase.
            /// </summary>
            public void StartList()
            {
                Devices.Clear();
                RaiseStartScanning();

                SocketTX_.Connect(BroadcastAddress, 65535);
                SocketTX.CollegaPrimaInterfacciaDiRete();
                Request = TipoRichiesta.List;
                FaseElenco = FaseComm.cmdX_1di3;
                StartComm();
            }
            /// <summary>
            /// Only changes Request; the timer keeps running until a step that checks Request ends
            /// the sequence, such as a missed answer or the logout reply, and Completed is raised
            /// then.
            /// </summary>
            public void StopList()
            {
                if (Running) Request = TipoRichiesta.Close;
            }

            /// <summary>
            /// Joins the address bytes as decimal numbers with dots, so bytes 0, 1, 2, 10, 20, 255
            /// give 0.1.2.10.20.255; this is the form sent after W and A, and the form
            /// LanvotroNetPort parses back.
            /// </summary>
            private static string ConvertMacInTibboStyle(PhysicalAddress MAC)
            {
                byte[] mac1;
                mac1 = MAC.GetAddressBytes();
                return String.Join(".", mac1);
            }
            /// <summary>
            /// Reads the IP, mask and gateway of one device by sending W with its MAC, then L, GIP,
            /// GNM, GGI and finally O, with each reply raising the matching event. The first
            /// network interface is tried first; a missed answer binds the next one and starts
            /// again from W.
            /// </summary>
            public void StartReadIP(PhysicalAddress IndirizzoMAC)
            {
                SelectedMAC = ConvertMacInTibboStyle(IndirizzoMAC);
                SocketTX.CollegaPrimaInterfacciaDiRete();
                ProvaLetturaPorta();
            }
            /// <summary>
            /// Writes new settings to one device in the order A (MAC and new IP), W, L, SNM, SGI,
            /// SON, SDN, SDCA followed by the text 20, and O. A missed answer binds the next
            /// network interface and retries from A.
            /// </summary>
            public void StartSetupPort(PhysicalAddress IndirizzoMAC, String IndirizzoIP, String Mask, String Gateway, String Owner, String Device)
            {
                InterfaceType = "";
                SelectedMAC = ConvertMacInTibboStyle(IndirizzoMAC);
                IPSetup = IndirizzoIP;
                MaskSetup = Mask;
                GatewaySetup = Gateway;
                OwnerSetup = Owner;
                DeviceSetup = Device;
                SocketTX.CollegaPrimaInterfacciaDiRete();
                ProvaSetupPorta();
            }
            /// <summary>
            /// Also the retry entry point, so it resets both phase and Request before sending W
            /// with SelectedMAC again.
            /// </summary>
            private void ProvaLetturaPorta()
            {
                FaseElenco = FaseComm.cmdW;
                Request = TipoRichiesta.GetIP;
                StartComm(SelectedMAC);
            }
            /// <summary>
            /// The A command carries the MAC text and the new IP joined by two slashes: A, then the
            /// MAC, then //, then the IP.
            /// </summary>
            private void ProvaSetupPorta()
            {
                Request = TipoRichiesta.SetupIP;
                FaseElenco = FaseComm.cmdA;
                StartComm(SelectedMAC + "//" + IPSetup);
            }

            /// <summary>
            /// True only while a listing runs and StopList has not been called; StopComm also
            /// clears it.
            /// </summary>
            public bool Scanning
            {
                get
                {
                    return (Request == TipoRichiesta.List);
                }
            }
            /// <summary>
            /// The Raise methods are virtual so a subclass can intercept events; apart from
            /// StartScanning they are called from Timer1_Tick, so handlers run on a thread-pool
            /// thread, not on the caller's thread.
            /// </summary>
            protected virtual void RaiseNewDevice(string IndirizzoMAC, string Owner, string Device)
            {
                NewPort?.Invoke(this, new NewPortEventArgs(IndirizzoMAC, Owner, Device));
            }
            protected virtual void RaiseStartScanning()
            {
                if (StartScanning != null) StartScanning(this, new EventArgs());
            }
            protected virtual void RaiseEndScanning()
            {
                if (EndScanning != null) EndScanning(this, new EventArgs());
            }
            protected virtual void RaiseCompleted()
            {
                if (Completed != null) Completed(this, new EventArgs());
            }
            protected virtual void RaiseNewError(string MACaddress, string Error, int ErrCode)
            {
                NewError?.Invoke(this, new NewErrorEventArgs(MACaddress, Error, ErrCode));
            }
            protected virtual void RaiseWrongData(string MACaddress, string Error, int ErrCode)
            {
                WrongData?.Invoke(this, new NewErrorEventArgs(MACaddress, Error, ErrCode));
            }
            protected virtual void RaiseNewIP(string MACaddress, string IPaddress)
            {
                NewIP?.Invoke(this, new NewIPEventArgs(MACaddress, IPaddress));
            }
            protected virtual void RaiseNewNM(string MACaddress, string SubnetMask)
            {
                NewSubnetMask?.Invoke(this, new NewSubnetMaskEventArgs(MACaddress, SubnetMask));
            }
            protected virtual void RaiseNewGateway(string MACaddress, string GatewayIP)
            {
                NewGatewayIP?.Invoke(this, new NewGatewayIPEventArgs(MACaddress, GatewayIP));
            }
            protected virtual void RaiseNewPortNumber(string IndirizzoMAC, string Port)
            {
                NewPortNumber?.Invoke(this, new NewPortNumberEventArgs(IndirizzoMAC, Port));
            }

            /// <summary>
            /// Each tick does one of three things, in priority order: handle one received reply,
            /// count down a pending Attesa wait, or count a silent tick toward the timeout of the
            /// current phase. A reply therefore postpones any pending wait and timeout by a full
            /// tick.
            /// </summary>
            private void Timer1_Tick(object sender, ElapsedEventArgs e)
            {
                // The read fills Sender with the address the reply came from, and during listing
                // that address becomes the device's IP.
                IPEndPoint Sender = new IPEndPoint(IPAddress.Any, 65535);
                Timer1.Stop();
                byte[] ReceiveBytes = new byte[0];
                // A 1 ms read keeps the tick short; any exception from the read, a timeout
                // included, is swallowed, so an empty ReceiveBytes means nothing arrived.
                SocketTX.ReadTimeout = 1;
                try { SocketTX.ReadBytes(ref ReceiveBytes, 1, ref Sender); }
                catch (Exception) { }
                if (ReceiveBytes.Count() > 0)
                {
                    Debug.Print("Ricevuta per " + FaseElenco.ToString() + ": " + Encoding.ASCII.GetString(ReceiveBytes));
                    switch (FaseElenco)
                    {
                        case FaseComm.cmdX_1di3:
                        case FaseComm.cmdY_1di3:
                        case FaseComm.cmdX_2di3:
                        case FaseComm.cmdY_2di3:
                        case FaseComm.cmdX_3di3:
                        case FaseComm.cmdY_3di3:
                        case FaseComm.cmdX_aIP:
                        case FaseComm.cmdY_aIP:
                        case FaseComm.cmdECHO:
                            // Listing replies start with 'A' or 'B' followed by slash-separated
                            // fields: words[0] is the MAC text, words[4] the owner and words[5]
                            // the device name, so at least six fields are needed and a five-field
                            // reply is ignored.
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                String[] words = R.Split(new char[] { '/' });
                                if (words.Count() > 5)
                                {
                                    AddNewDevice(words[0], Sender.Address.ToString(), "A", words[4], words[5], 0, 0, 0);
                                }
                            }
                            // 'B' replies may also carry firmware in words[2], build in words[6]
                            // and hardware in words[7]; with six or seven fields only the firmware
                            // is read, and Convert.ToInt16 throws on a non-numeric field.
                            if (ReceiveBytes[0] == Convert.ToByte('B'))
                            {
                                var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                String[] words = R.Split(new char[] { '/' });
                                InterfaceType = "B";
                                if (words.Count() > 7)
                                {
                                    AddNewDevice(words[0], Sender.Address.ToString(), "B", words[4], words[5], Convert.ToInt16(words[2]), Convert.ToInt16(words[6]), Convert.ToInt16(words[7]));
                                    VersioneFirm = Convert.ToInt16(words[2]);
                                    VersioneBuild = Convert.ToInt16(words[6]);
                                    TipoHardware = Convert.ToInt16(words[7]);
                                }
                                else if (words.Count() > 5)
                                {
                                    AddNewDevice(words[0], Sender.Address.ToString(), "B", words[4], words[5], Convert.ToInt16(words[2]), 0, 0);
                                    VersioneFirm = Convert.ToInt16(words[2]);
                                    TipoHardware = 0;
                                    VersioneBuild = 0;
                                }
                            }
                            // Any reply during listing resets the silence count, so the ECHO phase
                            // ends only after 1 s with no replies; Indice is reset for the device
                            // walk that follows.
                            ContaTick = 0;
                            Indice = 0;
                            break;

                        // An 'A' reply to W moves on to L; any other reply is ignored, and the
                        // phase then runs into its timeout.
                        case FaseComm.cmdW:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                FaseElenco = FaseComm.cmdL;
                                Interroga();
                            }
                            break;
                        // After L, setup goes straight to SNM with the new mask while reading goes
                        // to GIP; a reply other than 'A' raises WrongData and leaves the phase to
                        // time out.
                        case FaseComm.cmdL:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdSNM;
                                    Interroga(MaskSetup);
                                }
                                else
                                {
                                    FaseElenco = FaseComm.cmdGIP;
                                    Interroga();
                                }
                            }
                            else
                            {
                                RaiseWrongData(SelectedMAC, "Login rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // In read and list mode the text after the reply letter is raised as
                        // NewIP. Indice is advanced here, so during a listing the next
                        // InterrogaNextTibbo picks the following device even if later steps time
                        // out.
                        case FaseComm.cmdGIP:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                }
                                else
                                {
                                    var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                    RaiseNewIP(SelectedMAC, R);
                                    Indice++;

                                    FaseElenco = FaseComm.cmdGNM;
                                    Interroga();
                                }
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Get IP-address rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // Same pattern for the subnet mask: NewSubnetMask gets the raw reply text
                        // after the letter.
                        case FaseComm.cmdGNM:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                }
                                else
                                {
                                    var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                    RaiseNewNM(SelectedMAC, R);

                                    FaseElenco = FaseComm.cmdGGI;
                                    Interroga();
                                }
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Get IP-address rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // The gateway is the last value read, after which the sequence logs out
                        // with O.
                        case FaseComm.cmdGGI:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                }
                                else
                                {
                                    var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                    RaiseNewGateway(SelectedMAC, R);

                                    FaseElenco = FaseComm.cmdO;
                                    Interroga();
                                }
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Get IP-address rejected.", ReceiveBytes[0]);
                            }
                            break;
                        case FaseComm.cmdGPN:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                }
                                else
                                {
                                    var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Count() - 1);
                                    RaiseNewPortNumber(SelectedMAC, R);

                                    FaseElenco = FaseComm.cmdO;
                                    Interroga();
                                }
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Get port number rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // Logout ends a single-device operation; during a listing it moves on to
                        // the next entry in Devices instead.
                        case FaseComm.cmdO:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.List)
                                {
                                    InterrogaNextTibbo();
                                }
                                else ComandoCompletato();
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Logout rejected.", ReceiveBytes[0]);
                            }
                            break;

                        // After A is accepted the tick waits 1500 ms before sending W: at the 400
                        // ms interval 1500 / 400 = 3.75, truncated to 3, plus 1 gives Attesa 4, so
                        // W goes out on the fourth silent tick.
                        case FaseComm.cmdA:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdW;
                                    InterrogaDopoAttesa(1500);
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Set IP rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // SNM and SGI replies each schedule the next setup command after the same
                        // 1500 ms wait, and the stored value is sent when Attesa reaches 0.
                        case FaseComm.cmdSNM:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdSGI;
                                    InterrogaDopoAttesa(1500);
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseWrongData(SelectedMAC, "Login rejected.", ReceiveBytes[0]);
                            }
                            break;
                        case FaseComm.cmdSGI:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdSON;
                                    InterrogaDopoAttesa(1500);
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseWrongData(SelectedMAC, "Login rejected.", ReceiveBytes[0]);
                            }
                            break;
                        // From SON on, commands follow without a wait: SDN with DeviceSetup, then
                        // SDCA with the text 20, then O.
                        case FaseComm.cmdSON:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdSDN;
                                    Interroga(DeviceSetup);
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Set IP rejected.", ReceiveBytes[0]);
                            }
                            break;
                        case FaseComm.cmdSDN:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdSDCA;
                                    Interroga("20");
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Set IP rejected.", ReceiveBytes[0]);
                            }
                            break;
                        case FaseComm.cmdSDCA:
                            if (ReceiveBytes[0] == Convert.ToByte('A'))
                            {
                                if (Request == TipoRichiesta.SetupIP)
                                {
                                    FaseElenco = FaseComm.cmdO;
                                    Interroga();
                                }
                                else ComandoErrato();
                            }
                            else
                            {
                                RaiseNewError(SelectedMAC, "Set IP rejected.", ReceiveBytes[0]);
                            }
                            break;
                    }
                }
                else if (Attesa > 0)
                {
                    // Attesa counts down only on silent ticks; at 0 the command of the current
                    // phase goes out with the stored value that phase needs, and a phase not
                    // listed here ends the operation.
                    Attesa--;
                    if (Attesa == 0)
                    {

                        switch (FaseElenco)
                        {
                            case FaseComm.cmdX_1di3:
                            case FaseComm.cmdY_1di3:
                            case FaseComm.cmdX_2di3:
                            case FaseComm.cmdY_2di3:
                            case FaseComm.cmdX_3di3:
                            case FaseComm.cmdY_3di3:
                            case FaseComm.cmdX_aIP:
                            case FaseComm.cmdY_aIP:
                                Interroga();
                                break;
                            case FaseComm.cmdW:
                                Interroga(SelectedMAC);
                                break;
                            case FaseComm.cmdSGI:
                                Interroga(GatewaySetup);
                                break;
                            case FaseComm.cmdSON:
                                Interroga(OwnerSetup);
                                break;
                            default:
                                ComandoErrato();
                                break;
                        }
                    }
                }
                else if (FaseElenco != FaseComm.idle)
                {
                    // Silent ticks are compared with a limit divided by the interval: ECHO allows
                    // 1000 / 400 = 2.5, so the third silent tick ends it, and other phases allow
                    // 3000 / 400 = 7.5, so the eighth silent tick acts.
                    ContaTick++;
                    if (FaseElenco == FaseComm.cmdECHO)
                    {
                        if (ContaTick > 1000 / Timer1.Interval)
                        {
                            // Ends the broadcast rounds: EndScanning fires and the device walk
                            // starts at index 0; with no device found InterrogaNextTibbo stops at
                            // once and Completed follows.
                            RaiseEndScanning();
                            Indice = 0;
                            InterrogaNextTibbo();
                        }
                    }
                    else
                    {
                        if (ContaTick > 3000 / Timer1.Interval)
                        {
                            // A device that gives no answer to GNM or GGI is still logged out, and
                            // a missing gateway is reported as 0.0.0.0.
                            if (FaseElenco == FaseComm.cmdGNM)
                            {
                                FaseElenco = FaseComm.cmdO;
                                Interroga();
                            }
                            else if (FaseElenco == FaseComm.cmdGGI)
                            {
                                RaiseNewGateway(SelectedMAC, "0.0.0.0");

                                FaseElenco = FaseComm.cmdO;
                                Interroga();
                            }
							else if (FaseElenco == FaseComm.cmdSNM)
							{
								// During setup a silent SNM or SGI step moves on to the next value
								// at once, without the 1500 ms wait used after an 'A' reply.
								if (Request == TipoRichiesta.SetupIP)
								{
									FaseElenco = FaseComm.cmdSGI;
									Interroga(GatewaySetup);
								}
								else ComandoErrato();
							}
							else if (FaseElenco == FaseComm.cmdSGI)
							{
								if (Request == TipoRichiesta.SetupIP)
								{
									FaseElenco = FaseComm.cmdSON;
									Interroga(OwnerSetup);
								}
								else ComandoErrato();
							}
                            else
                            {
                                // Any other silent phase counts as a missed answer and goes to
                                // MancataRisposta.
                                MancataRisposta();
                            }
                        }
                    }
                }
                // Restarting only while Running lets a StopComm called during this tick end the
                // loop.
                if (Running) Timer1.Start();
            }
            /// <summary>
            /// Order matters: Running is set before Interroga so that a delay requested by the
            /// first phase is kept, and the timer starts only after the first command is sent. The
            /// interval is assigned after that first send; for the 1 ms X/Y delay any interval
            /// gives one tick.
            /// </summary>
            private void StartComm(string Opzione = "")
            {
                Running = true;
                ContaTick = 0;

                Attesa = 0;
                Interroga(Opzione);
                Timer1.Interval = 400;
                Timer1.AutoReset = false;
                Timer1.Start();
            }
            /// <summary>
            /// Converts milliseconds into whole ticks plus one, so 1 ms gives 1 tick and 1500 ms
            /// gives 4 ticks at 400 ms; nothing is scheduled while no operation is running.
            /// </summary>
            private void InterrogaDopoAttesa(int millis)
            {
                if (Running) Attesa = (int)(millis / Timer1.Interval) + 1;
            }
            /// <summary>
            /// Builds the ASCII command for the current phase from its letters plus Opzione and
            /// sends it to the broadcast address on port 65535 through SocketTX. The X/Y listing
            /// phases advance FaseElenco themselves and schedule the next send one tick later, so
            /// the rounds need no reply; every other phase stays where it is until Timer1_Tick sees
            /// an answer or a timeout.
            /// </summary>
            private void Interroga(string Opzione = "")
            {
                byte[] Command = new byte[0];
                // Clearing Attesa first means every send cancels any wait still pending.
                Attesa = 0;
                switch (FaseElenco)
                {
                    case FaseComm.cmdX_1di3:
                        Command = Encoding.ASCII.GetBytes("X");
                        FaseElenco = FaseComm.cmdY_1di3;
                        InterrogaDopoAttesa(1);
                        break;
                    case FaseComm.cmdY_1di3:
                        Command = Encoding.ASCII.GetBytes("Y");
                        FaseElenco = FaseComm.cmdX_2di3;
                        InterrogaDopoAttesa(1);
                        break;
                    case FaseComm.cmdX_2di3:
                        Command = Encoding.ASCII.GetBytes("X");
                        FaseElenco = FaseComm.cmdY_2di3;
                        InterrogaDopoAttesa(1);
                        break;
                    case FaseComm.cmdY_2di3:
                        Command = Encoding.ASCII.GetBytes("Y");
                        FaseElenco = FaseComm.cmdX_3di3;
                        InterrogaDopoAttesa(1);
                        break;
                    case FaseComm.cmdX_3di3:
                        Command = Encoding.ASCII.GetBytes("X");
                        FaseElenco = FaseComm.cmdY_3di3;
                        InterrogaDopoAttesa(1);
                        break;
                    case FaseComm.cmdY_3di3:
                        Command = Encoding.ASCII.GetBytes("Y");
                        // The last Y moves to ECHO with no delay, and from then on only replies
                        // and the 1 s silence limit drive the listing.
                        FaseElenco = FaseComm.cmdECHO;
                        break;
                    // W stores Opzione as SelectedMAC, which the following events report as the
                    // device's MAC.
                    case FaseComm.cmdW:
                        SelectedMAC = Opzione;
                        Command = Encoding.ASCII.GetBytes("W" + SelectedMAC);
                        break;
                    case FaseComm.cmdL:
                        Command = Encoding.ASCII.GetBytes("L");
                        break;
                    case FaseComm.cmdGIP:
                        Command = Encoding.ASCII.GetBytes("GIP");
                        break;
                    case FaseComm.cmdGGI:
                        Command = Encoding.ASCII.GetBytes("GGI");
                        break;
                    case FaseComm.cmdGNM:
                        Command = Encoding.ASCII.GetBytes("GNM");
                        break;
                    case FaseComm.cmdGPN:
                        Command = Encoding.ASCII.GetBytes("GPN");
                        break;
                    case FaseComm.cmdO:
                        Command = Encoding.ASCII.GetBytes("O");
                        break;
                    case FaseComm.cmdA:
                        Command = Encoding.ASCII.GetBytes("A" + Opzione);
                        break;
                    case FaseComm.cmdSNM:
                        Command = Encoding.ASCII.GetBytes("SNM" + Opzione);
                        break;
                    case FaseComm.cmdSGI:
                        Command = Encoding.ASCII.GetBytes("SGI" + Opzione);
                        break;
                    case FaseComm.cmdSON:
                        Command = Encoding.ASCII.GetBytes("SON" + Opzione);
                        break;
                    case FaseComm.cmdSDN:
                        Command = Encoding.ASCII.GetBytes("SDN" + Opzione);
                        break;
                    case FaseComm.cmdSBR:
                        Command = Encoding.ASCII.GetBytes("SBR" + Opzione);
                        break;
                    case FaseComm.cmdSSI:
                        Command = Encoding.ASCII.GetBytes("SSI" + Opzione);
                        break;
                    case FaseComm.cmdSDCA:
                        Command = Encoding.ASCII.GetBytes("SDCA" + Opzione);
                        break;
                    case FaseComm.cmdSDS:
                        Command = Encoding.ASCII.GetBytes("SDS" + Opzione);
                        break;
                }
                // Send failures are swallowed, so the phase then times out exactly as if no answer
                // had come.
                try
                {
                    SocketTX.Send(Command, Command.Count(), new IPEndPoint(BroadcastAddress, 65535));
                    Debug.Print("Inviato " + Encoding.ASCII.GetString(Command));
                }
                catch (Exception) { }
                // Every send restarts the silence count for the new phase.
                ContaTick = 0;
            }

            /// <summary>
            /// Sends W for Devices[Indice] or, once every entry has been walked, ends the listing
            /// through StopComm; Indice itself is advanced in the GIP step. Returns whether a
            /// device was queried.
            /// </summary>
            private bool InterrogaNextTibbo()
            {
                if (Indice < Devices.Count())
                {
                    FaseElenco = FaseComm.cmdW;
                    Interroga(Devices[Indice].mac);
                    ContaTick = 0;
                    return true;
                }
                else
                {
                    StopComm();
                    return false;
                }
            }
            /// <summary>
            /// Ends a successful single-device operation through StopComm, which raises Completed.
            /// </summary>
            private void ComandoCompletato()
            {
                StopComm();
            }
            /// <summary>
            /// GetIP and SetupIP retry from their first command on the next network interface; any
            /// other request ends the operation, so a device that stays silent during a listing
            /// ends the whole listing.
            /// </summary>
            private void MancataRisposta()
            {
                if (Request == TipoRichiesta.GetIP)
                {
                    SocketTX.CollegaProssimaInterfacciaDiRete();
                    ProvaLetturaPorta();
                }
                else if (Request == TipoRichiesta.SetupIP)
                {
                    SocketTX.CollegaProssimaInterfacciaDiRete();
                    ProvaSetupPorta();
                }
                else
                {
                    StopComm();
                }
            }
            /// <summary>
            /// Ends the operation through StopComm; Completed is the only event raised, with no
            /// separate failure event.
            /// </summary>
            private void ComandoErrato()
            {
                StopComm();
            }
            /// <summary>
            /// Stops the timer, returns to idle and raises Completed, keeping Devices and the last
            /// values.
            /// </summary>
            private void StopComm()
            {
                Timer1.Stop();
                FaseElenco = FaseComm.idle;
                // Request is released before Running, so a caller that waits for Running to end,
                // or a Completed handler, can start the next operation.
                Request = TipoRichiesta.Close;
                Running = false;
                RaiseCompleted();
            }

            /// <summary>
            /// Plain record of one listing reply; mac is the text form from the reply, compared by
            /// string equality in GetDeviceInfo and AddNewDevice.
            /// </summary>
            public class DeviceInfo
            {
                public String mac;
                public String IP;
                public String Type;
                public String Owner;
                public String Device;
                public int verFirm;
                public int numBuild;
                public int Hardware;

                public DeviceInfo(String MAC, String IP, String Type, String Owner, String Device, int verFirm, int verBuild, int Hardware)
                {
                    this.mac = MAC;
                    this.IP = IP;
                    this.Type = Type;
                    this.Owner = Owner;
                    this.Device = Device;
                    this.verFirm = verFirm;
                    this.numBuild = verBuild;
                    this.Hardware = Hardware;
                }
            }
        }


        /// <summary>
        /// Discovers devices only: a one-shot 20 ms timer alternates between reading one reply and
        /// sending one probe, one network interface after another, and raises NewDevice for each
        /// new MAC. On each interface it first probes every device already found directly, then
        /// sends four broadcast Y and four broadcast X, then moves to the next interface; when none
        /// is left, Completed fires and running ends.
        /// </summary>
        public class LanvotroNetPort
        {
            public delegate void NewDeviceEventHandler(object sender, DeviceInfo e);
            public delegate void NewErrorEventHandler(object sender, NewErrorEventArgs e);
            public delegate void NewGatewayIPEventHandler(object sender, NewGatewayIPEventArgs e);
            public delegate void NewIPEventHandler(object sender, NewIPEventArgs e);
            public delegate void NewPortEventHandler(object sender, NewPortEventArgs e);
            public delegate void NewPortNumberEventHandler(object sender, NewPortNumberEventArgs e);
            public delegate void NewSubnetMaskEventHandler(object sender, NewSubnetMaskEventArgs e);

            public event NewDeviceEventHandler NewDevice;
            public event NewErrorEventHandler NewError;
            public event EventHandler Completed;
            public event EventHandler StartScanning;

            /// <summary>
            /// Cleared only by StartComm, so devices from earlier interfaces stay listed and get
            /// direct probes on later interfaces.
            /// </summary>
            public List<DeviceInfo> Devices { get; private set; }

            private ClientUdpBroadcast SocketBroadcast = new ClientUdpBroadcast();
            private Timer Timer1 = new Timer();
            /// <summary>
            /// Decides whether a tick sends a probe and whether the timer restarts; ticks, StopList
            /// and StopComm all write it.
            /// </summary>
            private bool running = false;

            public LanvotroNetPort()
            {
                Devices = new List<DeviceInfo>();
                Timer1.Elapsed += Timer1_Tick;
            }
            /// <summary>
            /// Ignored while a scan is running; StartScanning is raised before StartComm clears
            /// Devices.
            /// </summary>
            public void StartList()
            {
                if (!running)
                {
                    RaiseStartScanning();
                    StartComm();
                }
            }
            /// <summary>
            /// Only clears running: the next tick neither sends nor restarts the timer, and no
            /// Completed is raised.
            /// </summary>
            public void StopList()
            {
                if (running)
                {
                    running = false;
                }
            }
            /// <summary>
            /// Also true while a tick is still pending after StopList, so callers polling it see
            /// the scan end only once the timer has stopped.
            /// </summary>
            public bool Running
            {
                get { return running || Timer1.Enabled; }
            }

            protected virtual void RaiseStartScanning()
            {
                if (StartScanning != null) StartScanning(this, new EventArgs());
            }
            protected virtual void RaiseCompleted()
            {
                if (Completed != null) Completed(this, new EventArgs());
            }
            protected virtual void RaiseNewError(string MACaddress, string Error, int ErrCode)
            {
                NewError?.Invoke(this, new NewErrorEventArgs(MACaddress, Error, ErrCode));
            }

            /// <summary>
            /// Indirizzati counts devices already probed directly on the current interface, and
            /// Xinviate and Yinviate count broadcasts sent; all three are reset for each interface.
            /// </summary>
            int Indirizzati = 0;
            int Xinviate = 0;
            int Yinviate = 0;
            /// <summary>
            /// A tick that receives a reply sends nothing, so a busy network slows the probing, and
            /// only a silent tick sends the next probe.
            /// </summary>
            private void Timer1_Tick(object sender, ElapsedEventArgs e)
            {
                IPEndPoint Sender = new IPEndPoint(IPAddress.Any, 65535);
                Timer1.Stop();
                byte[] ReceiveBytes = new byte[0];
                try { SocketBroadcast.ReadBytes(ref ReceiveBytes, 1, ref Sender); }
                catch (Exception) { }

                if (ReceiveBytes.Count() > 0)
                {
                    Debug.Print("Ricevuta: " + Encoding.ASCII.GetString(ReceiveBytes));

                    if (ReceiveBytes[0] == Convert.ToByte('A'))
                    {
                        var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Length - 1);
                        String[] words = R.Split(new char[] { '/' });
                        if (words.Length > 5)
                        {
                            // The MAC text is dotted decimal bytes, so 0.1.2.10.20.255 becomes a
                            // six-byte PhysicalAddress; byte.Parse throws on a part above 255 or
                            // on a part that is not numeric.
                            var bytes = Array.ConvertAll(words[0].Split('.'), byte.Parse);
                            // An 'A' reply marks the device as isTibbo with versions 0; a 'B'
                            // reply marks it not isTibbo and reads the versions from the same
                            // fields as TibboPort.
                            AddNewDevice(new PhysicalAddress(bytes), Sender.Address.ToString(), true, words[4], words[5], 0, 0, 0);
                        }
                    }
                    if (ReceiveBytes[0] == Convert.ToByte('B'))
                    {
                        var R = Encoding.ASCII.GetString(ReceiveBytes, 1, ReceiveBytes.Length - 1);
                        String[] words = R.Split(new char[] { '/' });
                        if (words.Length > 7)
                        {
                            var bytes = Array.ConvertAll(words[0].Split('.'), byte.Parse);
                            AddNewDevice(new PhysicalAddress(bytes), Sender.Address.ToString(), false, words[4], words[5], Convert.ToInt16(words[2]), Convert.ToInt16(words[6]), Convert.ToInt16(words[7]));
                        }
                        else if (words.Length > 5)
                        {
                            var bytes = Array.ConvertAll(words[0].Split('.'), byte.Parse);
                            AddNewDevice(new PhysicalAddress(bytes), Sender.Address.ToString(), false, words[4], words[5], Convert.ToInt16(words[2]), 0, 0);
                        }
                    }
                }
                else if (running)
                {
                    byte[] Command = new byte[0];
                    // Broadcast is the default target, and a direct probe replaces it with the
                    // device's own IP.
                    IPEndPoint InviatoA = new IPEndPoint(IPAddress.Broadcast, 65535);
                    // Direct probes come first and the check runs on every tick, so a device found
                    // during the broadcast rounds gets its own probe on the next silent tick;
                    // isTibbo devices get X and the others get Y.
                    if (Devices.Count() > Indirizzati)
                    {
                        if (Devices[Indirizzati].isTibbo)
                        {
                            Command = Encoding.ASCII.GetBytes("X");
                        }
                        else
                        {
                            Command = Encoding.ASCII.GetBytes("Y");
                        }
                        InviatoA = new IPEndPoint(IPAddress.Parse(Devices[Indirizzati].IP), 65535);
                        Indirizzati++;
                    }
                    else if (Yinviate < 4)
                    {
                        // Four Y and then four X broadcasts follow; with no replies and no
                        // devices, an interface takes nine silent ticks before the scan moves on.
                        Command = Encoding.ASCII.GetBytes("Y");
                        Yinviate++;
                    }
                    else if (Xinviate < 4)
                    {
                        Command = Encoding.ASCII.GetBytes("X");
                        Xinviate++;
                    }
                    else
                    {
                        // After the broadcasts the scan moves to the next interface; if that
                        // fails, running becomes false and the send below is skipped.
                        ScansioneInterfacciaCompletata();
                    }
                    if (running)
                    {
                        try
                        {
                            SocketBroadcast.Send(Command, Command.Count(), InviatoA);
                            Debug.Print("Inviato " + Encoding.ASCII.GetString(Command));
                        }
                        catch (Exception) { }
                    }
                }
                if (running) Timer1.Start();

            }
            /// <summary>
            /// Resets the per-interface counters and binds the next interface; when
            /// CollegaProssimaInterfacciaDiRete returns false the scan is over, so Completed fires
            /// and running is cleared.
            /// </summary>
            private void ScansioneInterfacciaCompletata()
            {
                Indirizzati = 0;
                Xinviate = 0;
                Yinviate = 0;
                if (!SocketBroadcast.CollegaProssimaInterfacciaDiRete())
                {
                    RaiseCompleted();
                    running = false;
                }
            }
            /// <summary>
            /// Clears Devices and the counters, binds the first interface and starts the 20 ms
            /// one-shot timer.
            /// </summary>
            private void StartComm()
            {
                Devices.Clear();
                Indirizzati = 0;
                Xinviate = 0;
                Yinviate = 0;
                if (SocketBroadcast.CollegaPrimaInterfacciaDiRete())
                {
                    running = true;
                    Debug.Print("** Nuova scansione **");
                    Timer1.Interval = 20;
                    Timer1.AutoReset = false;
                    Timer1.Start();
                }
                else
                {
                    // A later interface may bind: then the scan runs from there.
                    running = true;
                    ScansioneInterfacciaCompletata();
                    if (running)
                    {
                        Timer1.Interval = 20;
                        Timer1.AutoReset = false;
                        Timer1.Start();
                    }
                }
            }
            /// <summary>
            /// Ends a scan at once: unlike StopList it stops the timer itself and raises Completed.
            /// </summary>
            public void StopComm()
            {
                Timer1.Stop();
                running = false;
                RaiseCompleted();
            }
            /// <summary>
            /// Matches by PhysicalAddress equality, which compares the address bytes; Info is null
            /// when nothing matches.
            /// </summary>
            public bool GetDeviceInfo(PhysicalAddress MAC, out DeviceInfo Info)
            {
                foreach (DeviceInfo dev in Devices)
                {
                    if (Equals(dev.MAC, MAC))
                    {
                        Info = dev;
                        return true;
                    }
                }
                Info = null;
                return false;
            }
            /// <summary>
            /// Adds each MAC once and raises NewDevice with the stored entry; a later reply from a
            /// known MAC is ignored even if its IP differs.
            /// </summary>
            private void AddNewDevice(PhysicalAddress MAC, String IP, Boolean Tibbo, String Owner, String Device, int verFirm, int verBuild, int Hardware)
            {
                bool found = false;
                try
                {
                    foreach (var dev in Devices)
                    {
                        if (Equals(dev.MAC, MAC)) found = true;
                    }
                }
                catch (Exception) { throw; }
                if (!found)
                {
                    var NewDev = new DeviceInfo(MAC, IP, Tibbo, Owner, Device, verFirm, verBuild, Hardware);
                    Devices.Add(NewDev);
                    NewDevice?.Invoke(this, NewDev);
                }
            }
            /// <summary>
            /// Entry for one found device: the first IP seen is kept, and isTibbo decides whether
            /// later direct probes use X or Y.
            /// </summary>
            public class DeviceInfo
            {
                public PhysicalAddress MAC;
                public String IP;
                public String Type;
                public String Owner;
                public String Device;
                public int verFirm;
                public int numBuild;
                public int Hardware;
                public Boolean isTibbo;
                public Boolean XYdiretto;
                public DeviceInfo(PhysicalAddress mac, String IP, Boolean TibboType, String Owner, String Device, int verFirm, int verBuild, int Hardware)
                {
                    MAC = mac;
                    this.IP = IP;
                    isTibbo = TibboType;
                    this.Owner = Owner;
                    this.Device = Device;
                    this.verFirm = verFirm;
                    this.numBuild = verBuild;
                    this.Hardware = Hardware;
                    XYdiretto = false;
                }
                /// <summary>
                /// Hex text with hyphens from BitConverter, so bytes 0, 1, 2, 10, 20, 255 give
                /// 00-01-02-0A-14-FF.
                /// </summary>
                public string MACstring
                {
                    get { return BitConverter.ToString(MAC.GetAddressBytes()); }
                }
            }
        }
        /// <summary>
        /// Mirrors System.IO.Ports.StopBits value for value so that GenericComm can cast between
        /// the two; UsbPort.Open accepts only One and Two.
        /// </summary>
        public enum StopBits
        {
            None = (int)System.IO.Ports.StopBits.None,
            One = (int)System.IO.Ports.StopBits.One,
            Two = (int)System.IO.Ports.StopBits.Two,
            OnePointFive = (int)System.IO.Ports.StopBits.OnePointFive
        }
        /// <summary>
        /// Same value-for-value mirror of System.IO.Ports.Parity, used through casts in Open and
        /// OpenUSB.
        /// </summary>
        public enum Parity
        {
            None
                = (int)System.IO.Ports.Parity.None,
            Odd
                = (int)System.IO.Ports.Parity.Odd,
            Even
                = (int)System.IO.Ports.Parity.Even,
            Mark
                = (int)System.IO.Ports.Parity.Mark,
            Space
                = (int)System.IO.Ports.Parity.Space
        }
    }
}
