/*
 * Reads and writes bytes over a UdpClient connected to one endpoint, treating incoming datagrams
 * as a byte stream. Reads poll Available in a loop instead of blocking. Bytes of a datagram that a
 * read does not need stay in a queue for the next ReadByte or ReadBytes. Connect must come first,
 * since every other member uses the client it creates. IsOpen reflects only the flag that Connect
 * sets and Close clears.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net.Sockets;
using System.Net; 

namespace SocketUDP
{
    public class SocketUDPnocore
    {
        private Queue<byte> BufferTemp = new Queue<byte>();
        private UdpClient _socket;
        /// <summary>
        /// Each Receive overwrites this with the address of the datagram's sender.
        /// </summary>
        private IPEndPoint EP;
        public Int32 ReadTimeout
        {
            get { return _ReadTimeout; }
            set { _ReadTimeout = value; }
        }
        private Int32 _ReadTimeout = 1000;
        private bool _EthernetOpen = false;
        public void Connect(IPAddress IP, int Port)
        {
            EP = new IPEndPoint(IP, Port);
            _socket = new UdpClient();
            _socket.Connect(EP);
            _EthernetOpen = true;
        }
        public void Close()
        {
            _socket.Close();
            _EthernetOpen = false;
        }
        
        public Byte ReadByte()
        {
            Stopwatch StopWatch = Stopwatch.StartNew();
            while (true)
            {
                // Queued bytes are checked before the timeout, so a byte already buffered is
                // returned however long the call has run.
                if (BufferTemp.Count > 0)
                {
                    return BufferTemp.Dequeue();
                }
                if (StopWatch.ElapsedMilliseconds > _ReadTimeout)
                {
                    throw new System.TimeoutException("ReadByte in SocketUDP Exception");
                }
                if (_socket.Available > 0)
                {
                    Byte[] Temp= _socket.Receive(ref EP);
                    foreach (Byte Temp2 in Temp) BufferTemp.Enqueue(Temp2);
                }
            }
        }
        public void ReadBytes(Byte[] Buffer, int Count)
        {
            Stopwatch StopWatch = Stopwatch.StartNew();
            int index = 0;
            while (index< Count)
            {
                if (BufferTemp.Count > 0)
                {
                    Buffer[index] = BufferTemp.Dequeue();
                    index++;
                }
                if (StopWatch.ElapsedMilliseconds > _ReadTimeout)
                {
                    throw new System.TimeoutException("ReadByte in SocketUDP Exception");
                }
                // Bytes go straight into Buffer until Count is reached, and the rest of the
                // datagram is queued. For example, Count 4 with index 0 and a 6-byte datagram
                // fills Buffer and queues 2 bytes.
                if (_socket.Available > 0)
                {
                    Byte[] Temp = _socket.Receive(ref EP);
                    foreach (Byte Temp2 in Temp)
                    {
                        if (index < Count)
                        {
                            Buffer[index] = Temp2;
                            index++;
                        }
                        else
                        {
                            BufferTemp.Enqueue(Temp2);
                        }
                    }
                }
            }
        }
        public void Send(Byte[] Buffer, int Bytes)
        {
            _socket.Send(Buffer, Bytes);
        }
        public void DiscardInBuffer()
        {
            Stopwatch StopWatch = Stopwatch.StartNew();
            while (true)
            {
                // Each datagram restarts the stopwatch, so draining ends only after _ReadTimeout
                // ms with no data arriving.
                if (_socket.Available > 0)
                {
                    _socket.Receive(ref EP);
                    StopWatch.Restart();
                }
                if (StopWatch.ElapsedMilliseconds > _ReadTimeout)
                {
                    break;
                }
            }
            BufferTemp.Clear();
        }
        
        public bool IsOpen
        {
            get { return _EthernetOpen; }
        }
    }
}
