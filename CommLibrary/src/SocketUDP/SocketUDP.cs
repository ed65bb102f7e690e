/*
 * Treats UDP traffic with one remote endpoint as a byte stream. Connect stores the endpoint and
 * creates a Socket bound to a free local port, plus a UdpClient with broadcasts enabled. Send
 * writes a datagram to the stored endpoint. ReadByte and ReadBytes call Receive to pull datagrams
 * into a shared byte queue and hand bytes out from it, so one datagram can serve several reads. On
 * a read timeout the socket is replaced. The UdpClient serves only the overloads that take an
 * explicit IPEndPoint. Connect must run before any send or read.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Diagnostics;
using System.Net.Sockets;
using System.Net;
using System.Linq;

namespace SocketUDP
{
    public class SocketUDP
    {
        /// <summary>
        /// Used by Send and Receive; it is null before Connect and after Close, which is what
        /// IsOpen reports.
        /// </summary>
        private Socket socket = null;
        private UdpClient noCoreSocket;

        private IPEndPoint EndPoint;
        private Int32 _ReadTimeout = 1000;

        /// <summary>
        /// One Receive call delivers at most these 128 bytes.
        /// </summary>
        private byte[] ReciveBuffer = new byte[128];

        /// <summary>
        /// Bytes received but not yet returned; they persist between calls, so the rest of a
        /// datagram feeds the next read.
        /// </summary>
        private Queue<byte> BufferTemp = new Queue<byte>();

        public int ReadTimeout
        {
            get { return _ReadTimeout; }
            set {  _ReadTimeout = value; }
        }

        /// <summary>
        /// Only creates the sockets and binds the first to a free local port; nothing is connected
        /// here.
        /// </summary>
        public void Connect(IPAddress IP, int Port)
        {
                EndPoint = new IPEndPoint(IP, Port);
                socket = NuovoSocket();
                noCoreSocket = new UdpClient();
                noCoreSocket.EnableBroadcast = true;
        }
        public void Send(byte[] buffer, int count)
        {
            // Waits at most 10 ms for the send to complete and then returns whether or not it has.
            ManualResetEvent WaitEvent  = new ManualResetEvent(false);
            SocketAsyncEventArgs SocketAsyncEventArgs = new SocketAsyncEventArgs();
            SocketAsyncEventArgs.RemoteEndPoint = EndPoint;
            SocketAsyncEventArgs.Completed += (s, e) => WaitEvent.Set();
            SocketAsyncEventArgs.SetBuffer(buffer, 0, count);
            socket.SendToAsync(SocketAsyncEventArgs);
            WaitEvent.WaitOne(10);
        }
        /// <summary>
        /// Goes through the UdpClient; data arriving there is read only by the ReadBytes overload
        /// that takes a ref IPEndPoint.
        /// </summary>
        public void Send(byte[] buffer, int count, IPEndPoint EndPoint)
        {
            noCoreSocket.Send(buffer, count, EndPoint);
        }

        public Byte ReadByte()
        {
            Stopwatch StopWatch = Stopwatch.StartNew();
            if (socket != null)
            {
                // The elapsed time is checked only after Receive returns, and Receive itself waits
                // up to _ReadTimeout. With 1000 ms, a read with no data gives up after roughly one
                // to two seconds.
                while(BufferTemp.Count==0)
                {
                    Receive(ref EndPoint);
                    if (StopWatch.ElapsedMilliseconds > _ReadTimeout)
                    {
                        // A fresh socket, set up as in Connect, replaces the current one on
                        // timeout; closing the old one ends its pending receive.
                        socket.Dispose();
                        socket = NuovoSocket();
                        throw new System.TimeoutException("ReadByte timeout in SocketUDP Exception");
                    }
                }
            }
            // When socket is null the loop is skipped, and Dequeue on an empty queue throws
            // InvalidOperationException.
            return BufferTemp.Dequeue();
         }
        public void ReadBytes(Byte[] Buffer, int Count)
        {  
            Stopwatch StopWatch = Stopwatch.StartNew();
            int index = 0;
            if (socket != null)
            {
                while (index < Count)
                {
                    // Receives only when the queue is empty and copies one byte per pass. For
                    // example, Count 5 with a 3-byte datagram takes those 3 bytes and then
                    // receives again for the last 2.
                    if (BufferTemp.Count == 0)
                        Receive(ref EndPoint);
                    if (BufferTemp.Count > 0)
                        Buffer[index++] = BufferTemp.Dequeue();
                    if (StopWatch.ElapsedMilliseconds > _ReadTimeout)
                    {
                        socket.Dispose();
                        socket = NuovoSocket();
                        throw new System.TimeoutException("ReadByte in SocketUDP Exception");
                    }
                }
            }
        }
        /// <summary>
        /// Does not wait: it returns the whole pending datagram or an empty array, and EndPoint is
        /// set to the sender.
        /// </summary>
        public void ReadBytes(ref Byte[] buffer, int Count ,ref IPEndPoint EndPoint)
        {
            if (noCoreSocket.Available > 0)
                buffer = noCoreSocket.Receive(ref EndPoint);
            else
                buffer = new byte[0];
        }
        public void DiscardInBuffer()
        {
            // Ends only when ReadByte throws. Its timeout also replaces the socket, so a discard
            // takes at least one ReadTimeout.
            while(true)
            {
                try
                {
                    ReadByte();
                }
                catch (Exception)
                {
                    break;
                }
            }
            BufferTemp.Clear();
        }
        public void Close()
        {
            if (socket != null)
            {
                socket.Dispose();
                socket = null;
            }
            if (noCoreSocket != null) noCoreSocket.Close();
            noCoreSocket = null;
        }
        /// <summary>
        /// The socket for the stored EndPoint: broadcasts allowed, bound to a free local port.
        /// </summary>
        private static Socket NuovoSocket()
        {
            Socket nuovo = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            nuovo.EnableBroadcast = true;
            nuovo.Bind(new IPEndPoint(IPAddress.Any, 0));
            return nuovo;
        }
        public bool IsOpen
        {
            get { return socket!=null; }
        }

        /// <summary>
        /// Passes the stored EndPoint as RemoteEndPoint and waits up to _ReadTimeout for
        /// completion. It then queues BytesTransferred bytes, starting at Offset, so a wait with no
        /// data queues nothing.
        /// </summary>
        private void Receive(ref IPEndPoint EndPoint)
        {
            ManualResetEvent WaitEvent = new ManualResetEvent(false);
            SocketAsyncEventArgs SocketAsyncEventArgs = new SocketAsyncEventArgs();
            SocketAsyncEventArgs.RemoteEndPoint = EndPoint;
            SocketAsyncEventArgs.SetBuffer(ReciveBuffer, 0, ReciveBuffer.Length);
            SocketAsyncEventArgs.Completed += (s, e) => WaitEvent.Set();
            socket.ReceiveFromAsync(SocketAsyncEventArgs);
            WaitEvent.WaitOne(_ReadTimeout);
            for (int i=0;i< SocketAsyncEventArgs.BytesTransferred; i++)
              BufferTemp.Enqueue(SocketAsyncEventArgs.Buffer.ElementAt(SocketAsyncEventArgs.Offset + i));
        }    
    }
}
