using System;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace CallaNo.Comm
{
    /// <summary>
    /// Bind with CollegaPrimaInterfacciaDiRete before calling Send or ReadBytes, because the socket
    /// does not exist until then.
    /// </summary>
    public class ClientUdpBroadcast
    {
        int schedaDiRete = 0;
        int portaSchedaDiRete = 0;

        private NetworkInterface[] elencoSchedeDiRete;
        private UnicastIPAddressInformationCollection elencoUnicastIp;

        UdpClient noCoreSocket;

        // In millisecondi
        int _ReadTimeout = 10;

        #region Metodi

        /// <summary>
        /// Effettua il collegamento alla prima scheda di rete
        /// </summary>
        public bool CollegaPrimaInterfacciaDiRete()
        {
            schedaDiRete = 0;
            portaSchedaDiRete = 0;

            return CollegaProssimaInterfacciaDiRete();
        }


        public bool CollegaProssimaInterfacciaDiRete()
        {
            bool ret = false;

            // The loop ends only by binding an address or by running out of adapters; any
            // exception just skips the current address and goes on.
            while (true)
            {
                try
                {
                    // Legge l'elenco delle schede di rete solamente se mi ci devo collegare la prima volta.
                    if (schedaDiRete == 0)
                    {
                        elencoSchedeDiRete = NetworkInterface.GetAllNetworkInterfaces();
                    }

                    if (portaSchedaDiRete == 0)
                        schedaDiRete++;

                    // Both counters are 1-based cursors: schedaDiRete is the adapter number and
                    // portaSchedaDiRete the address number, where zero means "not started". Once
                    // the adapters run out, schedaDiRete returns to 0, so the next call reloads
                    // the list and starts over.
                    if (elencoSchedeDiRete.Length < schedaDiRete)
                    {
                        schedaDiRete = 0;
                        break;
                    }

                    NetworkInterface scheda = elencoSchedeDiRete[schedaDiRete - 1];

                    if (portaSchedaDiRete == 0)
                    {
                        elencoUnicastIp = scheda.GetIPProperties().UnicastAddresses;
                        Debug.Print("Scheda di rete " + scheda.Name + " " + scheda.Description);
                    }

                    portaSchedaDiRete++;

                    // Se il contatore dei cicli supera quello degli indirizzi sulla scheda, allora riparto dalla prima porta.
                    if (elencoUnicastIp.Count() < portaSchedaDiRete)
                    {
                        portaSchedaDiRete = 0;
                    }
                    else
                    {
                        UnicastIPAddressInformation aupip = elencoUnicastIp[portaSchedaDiRete - 1];

                        ret = TestBroadcast(scheda, aupip);

                        if (ret)
                        {
                            // The cursors stay on the address just bound, so calling
                            // CollegaProssimaInterfacciaDiRete again resumes with the following
                            // address.
                            Connect(aupip);
                            break;
                        }
                    }
                }
                catch (Exception)
                {
                    ret = false;
                }
            }

            return ret;
        }


        void Connect(UnicastIPAddressInformation uip)
        {
            IPEndPoint sorgente = new IPEndPoint(uip.Address, 0);
            // Port 0 lets the system pick a free local port on the chosen address. The socket of an
            // earlier bind is closed first.
            if (noCoreSocket != null) noCoreSocket.Close();
            noCoreSocket = new UdpClient(sorgente);
            noCoreSocket.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, optionValue: 1);
            // DontRoute keeps datagrams off the gateway, so they reach the local segment only.
            noCoreSocket.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontRoute, optionValue: 1);
        }


        /// <summary>
        /// Verifica se la scheda di rete ed il suo indirizzo Ip soddisfanno le condizioni per il broadcast
        /// </summary>
        public static bool TestBroadcast(NetworkInterface Interface, UnicastIPAddressInformation UnicastIP)
        {
            if (
                // Connessione attiva
                Interface.OperationalStatus == OperationalStatus.Up &&
                // Supporta multicast / broadcast
                Interface.SupportsMulticast == true &&
                // Supporta indirizzamento IPv4
                Interface.GetIPProperties().GetIPv4Properties() != null
                )
            {
                // The loopback check compares the IPv4 interface index, which is why the IPv4
                // properties must not be null first.
                int index = Interface.GetIPProperties().GetIPv4Properties().Index;

                // Esclude l'interfaccia di loopback
                if (NetworkInterface.LoopbackInterfaceIndex != index)
                {
                    // Accetta solo indirizzi IPv4
                    if (UnicastIP.Address.AddressFamily == AddressFamily.InterNetwork)
                        return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Never blocks: with nothing waiting, buffer becomes an empty array. Count is not used,
        /// and Receive returns the whole datagram.
        /// </summary>
        public void ReadBytes(ref byte[] buffer, int Count, ref IPEndPoint endPoint)
        {
            if (noCoreSocket.Available > 0) 
                buffer = noCoreSocket.Receive(ref endPoint);
            else
                buffer = new byte[0];
        }

        public void Send(byte[] buffer, int count, IPEndPoint endPoint)
        {
            noCoreSocket.Send(buffer, count, endPoint);
        }

        public int ReadTimeout { get { return _ReadTimeout; } set { _ReadTimeout = value; } }

        #endregion
    }
}
