/*
 * Discovers devices on the local network over UDP port 65535. StartList clears the device list and
 * opens the sockets, then a one-shot 20 ms timer polls for one reply per tick and, when none is
 * waiting, sends the next probe. Newly found devices are probed directly first, then "Y" and "X"
 * broadcasts follow until the scan completes. Replies starting with 'A' or 'B' are split on '/'
 * and added once per MAC, raising NewDevice. Running is shared between the tick and StopList and
 * decides whether the timer is restarted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Timers;
using System.Diagnostics;

namespace CommLibrary2
{
  public partial class GenericComm
  {
    /// <summary>
    /// Classe base per un dispositivo generico di tipo NetPort
    /// </summary>
    public class LanvotroNetPort
    {
      public delegate void NewPortEventHandler(object sender, NewPortEventArgs e);
      public delegate void NewIPEventHandler(object sender, NewIPEventArgs e);
      public delegate void NewSubnetMaskEventHandler(object sender, NewSubnetMaskEventArgs e);
      public delegate void NewGatewayIPEventHandler(object sender, NewGatewayIPEventArgs e);
      public delegate void NewPortNumberEventHandler(object sender, NewPortNumberEventArgs e);
      /// <summary>
      /// The second argument is the DeviceInfo held in the device list itself, so handlers get the
      /// same object GetDeviceInfo returns.
      /// </summary>
      public delegate void NewDeviceEventHandler(object sender, DeviceInfo e);
      public delegate void NewErrorEventHandler(object sender, NewErrorEventArgs e);

      private SocketUDP SocketTX = new SocketUDP();

      /// <summary>
      /// Devices.Count &gt; Indirizzati means a found device still waits for its direct probe;
      /// Xinviate and Yinviate count broadcast probes, each capped at 4 per scan.
      /// </summary>
      private int Indirizzati, Xinviate, Yinviate;

      /// <summary>
      /// Elapsed runs on a thread-pool thread because no SynchronizingObject is set, so NewDevice
      /// and Completed are raised there.
      /// </summary>
      private System.Timers.Timer Timer1 = new System.Timers.Timer();

      public bool Running { get; private set; }

      /// <summary>
      /// Where discovery probes go: the setting PELRIVIO_BROADCAST (environment), by default
      /// 255.255.255.255.
      /// </summary>
      public static IPAddress BroadcastAddress
      {
        // The variable is read and parsed on every access; text that is not an IP address makes
        // IPAddress.Parse throw FormatException.
        get { return IPAddress.Parse(Environment.GetEnvironmentVariable("PELRIVIO_BROADCAST") ?? "255.255.255.255"); }
      }

      /// <summary>
      /// IP is the reply's source address, not a field of the reply; Type is not set by the
      /// constructor.
      /// </summary>
      public class DeviceInfo
      {
        public string mac;
        public string IP;
        public string Type;
        public string Owner;
        public string Device;
        public int verFirm;
        public int numBuild;
        public int Hardware;
        public bool isTibbo;
        public bool XYdiretto;

        /// <summary>
        /// Costruttore
        /// </summary>
        /// <param name="MAC">Indirizzo del dispositivo</param>
        /// <param name="IP">IP attuale</param>
        /// <param name="TibboType">True Tibbo, False Microchip</param>
        public DeviceInfo(string MAC, string IP, bool TibboType, string Owner, string Device, int verFirm, int verBuild, int Hardware)
        {
          this.mac = MAC;
          this.IP = IP;
          this.isTibbo = TibboType;
          this.Owner = Owner;
          this.Device = Device;
          this.verFirm = verFirm;
          this.numBuild = verBuild;
          this.Hardware = Hardware;
          XYdiretto = false;
        }
      }

      //#################################################################################

      private List<DeviceInfo> Devices;

      public event NewDeviceEventHandler NewDevice;
      public event NewErrorEventHandler NewError;
      public event EventHandler Completed;

      /// <summary>
      /// Costruttore della classe LanvotroNetPort
      /// </summary>
      public LanvotroNetPort()
      {
        Devices = new List<DeviceInfo>();
        Timer1.Elapsed += Timer1_Tick;
      }
      //#################################################################################
      /// <summary>
      /// Avvia la connessione alla porta specificata
      /// NB opzione non è usata! 
      /// </summary>
      public void StartList()
      {
        Indirizzati = 0;
        Xinviate = 0;
        Yinviate = 0;
        // Reset before StartScanning is raised, so its handlers see an empty list.
        Devices.Clear();
        RaiseStartScanning();
        SocketTX.Connect(BroadcastAddress, 65535);
        StartComm();
      }

      /// <summary>
      /// Clears Running only: the pending tick still runs, sends nothing and does not restart the
      /// timer, and Completed is not raised on this path.
      /// </summary>
      public void StopList()
      {
        if (Running)
        {
          Running = false;
        }
      }

      public event EventHandler StartScanning;

      protected virtual void RaiseStartScanning()
      {
        StartScanning?.Invoke(this, new EventArgs());
      }

      protected virtual void RaiseCompleted()
      {
        Completed?.Invoke(this, new EventArgs());
      }

      protected virtual void RaiseNewError(string MACaddress, string Error, int ErrCode)
      {
        NewError?.Invoke(this, new NewErrorEventArgs(MACaddress, Error, ErrCode));
      }

      private void Timer1_Tick(object sender, ElapsedEventArgs e)
      {
        // Stopped on entry and restarted only at the end, so ticks never overlap; each tick
        // handles either one reply or one probe.
        Timer1.Stop();
        IPEndPoint ep = new IPEndPoint(IPAddress.Any, 65535);
        byte[] buffer = new byte[0];

        SocketTX.ReadTimeout = 10;
        try
        {
          // Non-blocking: buffer stays empty when no datagram is waiting, and ep receives the
          // sender's address.
          SocketTX.ReadBytes(ref buffer, 1, ref ep);
        }
        catch (Exception) { }


        if (buffer.Length == 0)
        {// Non sono ancora arrivate risposte
          if (Running)
          {//se siamo ancora in comunicazione
            byte[] send = new byte[0];
            IPEndPoint epx = new IPEndPoint(BroadcastAddress, 65535);
            if (Devices.Count > Indirizzati)
            {//Ho trovato nuovo dispositivo
              if (Devices[Indirizzati].isTibbo)
              {
                send = Encoding.ASCII.GetBytes("X");
              }
              else
              {
                send = Encoding.ASCII.GetBytes("Y");
              }
              epx = new IPEndPoint(IPAddress.Parse(Devices[Indirizzati].IP), 65535);
              Indirizzati++;
            }
            else
            {
              // Yinviate and Xinviate are not reset during a scan, so at most four Y then four X
              // broadcasts go out, and the next idle tick completes. Example: with no replies,
              // ticks 1-4 send Y, 5-8 send X, tick 9 raises Completed.
              if (Yinviate < 4)
              {
                send = Encoding.ASCII.GetBytes("Y");
                Yinviate++;
              }
              else
              {
                if (Xinviate < 4)
                {
                  send = Encoding.ASCII.GetBytes("X");
                  Xinviate++;
                }
                else
                {                  
                  RaiseCompleted();
                  Running = false;
                }
              }
            }

            // Re-checked because the completion branch above has just cleared Running.
            if (Running)
            {
              try
              {
                SocketTX.Send(send, send.Length, epx);
                Debug.Print("Inviato " + Encoding.ASCII.GetString(send));
              }
              catch (Exception) { }
            }

          }
        }
        else
        {
          Debug.Print("Ricevuta: " + Encoding.ASCII.GetString(buffer));
          // Ricevuta risposta dal dispositivo
          if (buffer[0] == Convert.ToByte('A'))
          {// Dispositivo HiperLan della T
            // The first byte selects the format and is dropped before splitting; 'A' replies need
            // at least six fields, and firmware, build and hardware are stored as 0.
            string Str = Encoding.ASCII.GetString(buffer, 1, buffer.Length - 1);
            string[] Buffers = Str.Split('/');
            if (Buffers.Length > 5)
              AddNewDevice(Buffers[0], ep.Address.ToString(), true, Buffers[4], Buffers[5],0,0,0);
          }
          if (buffer[0] == Convert.ToByte('B'))
          {//Dispositivo Hiperlan della A
            string Str = Encoding.ASCII.GetString(buffer, 1, buffer.Length - 1);
            string[] Buffers = Str.Split('/');
            //[0]=MAC
            //[1]=IP
            //[2]=versione Firmware
            //[4]=Proprietario
            //[5]=Identificativo dispositivo
            //[6]=Build Firmware
            //[7]=scheda hardware 0 classica, 1 CGS
            if (Buffers.Length > 6)
            {
              AddNewDevice(Buffers[0], ep.Address.ToString(), false, Buffers[4], Buffers[5], ParseShortField(Buffers[2]), ParseShortField(Buffers[6]), Buffers.Length > 7 ? ParseShortField(Buffers[7]) : 0);
            }
            else
              if (Buffers.Length > 5)
            {
              AddNewDevice(Buffers[0], ep.Address.ToString(), false, Buffers[4], Buffers[5], ParseShortField(Buffers[2]), 0, 0);
            }
          }
        }

        if (Running)
          Timer1.Start();
      }
      //#################################################################################################
      private static int ParseShortField(string Value)
      {
        short result;
        // Non-numeric or out-of-range text, such as "40000", becomes 0.
        return short.TryParse(Value, out result) ? result : 0;
      }

      //#################################################################################################
      private void StartComm(string Opzione = "")
      {
        // Set before the timer starts because the first tick checks it before probing.
        Running = true;
        Debug.Print("** Nuova scansione **");
        Timer1.Interval = 20;
        Timer1.AutoReset = false;
        Timer1.Start();
      }

      //################################################################################################
      public bool GetDeviceInfo(string MAC, ref DeviceInfo Info)
      {
        // MAC match is exact and case-sensitive; Info is left unchanged when false is returned.
        foreach (DeviceInfo Dev in Devices)
        {
          if (Dev.mac == MAC)
          {
            Info = Dev;
            return true;
          }
        }
        return false;
      }
      //############################################################################
      private void AddNewDevice(string MAC, string IP, bool Tibbo, string Owner, string Device, int verFirm, int verBuild, int Hardware)
      {
        // Repeated answers to broadcasts and direct probes are dropped by MAC, so NewDevice fires
        // once per MAC per scan.
        bool trovato = false;
        foreach (DeviceInfo Dev in Devices)
        {
          if (Dev.mac == MAC)
            trovato = true;
        }
        if (!trovato)
        {
          DeviceInfo Dev = new DeviceInfo(MAC, IP, Tibbo, Owner, Device, verFirm, verBuild, Hardware);
          Devices.Add(Dev);
          // The device is already in Devices, so a later idle tick probes it directly.
          NewDevice?.Invoke(this, Dev);
        }
      }
    }
  }
}
