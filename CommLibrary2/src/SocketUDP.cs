/*
 * Wraps two UDP objects that Connect creates together and that later calls rely on. A raw Socket
 * sends to and receives from the stored endpoint asynchronously, queues received bytes in
 * BufferTemp and hands them out byte by byte under a millisecond timeout. A broadcast-enabled
 * UdpClient sends to an explicit endpoint and returns whole datagrams only when one is already
 * waiting; GenericComm's discovery uses only this path.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Diagnostics;

namespace CommLibrary2
{
  public class SocketUDP
  {
    private Socket socket = null;
    /// <summary>
    /// Milliseconds; bounds both each single Receive wait and the total wait of ReadByte and
    /// ReadBytes(byte[], int).
    /// </summary>
    private int _ReadTimeout = 1000;
    public int ReadTimeout
    {
      get { return _ReadTimeout; }
      set { _ReadTimeout = value; }
    }
    private UdpClient noCoreSocket = null;
    /// <summary>
    /// At most 128 bytes of one datagram are taken per receive.
    /// </summary>
    private byte[] ReciveBuffer = new byte[128];
    private Queue<byte> BufferTemp = new Queue<byte>();
    private IPEndPoint EndPoint = null;
    /// <summary>
    /// Apertura porta 
    /// </summary>
    /// <param name="IP">IP del dispositivo</param>
    /// <param name="Port">Porta del dispositivo</param>
    public void Connect(IPAddress IP, int Port)
    {
      EndPoint = new IPEndPoint(IP, Port);      
      socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
      socket.EnableBroadcast = true;
      noCoreSocket = new UdpClient();
      noCoreSocket.EnableBroadcast = true;
    }

    /// <summary>
    /// Spedizione dati a dispositivo
    /// </summary>
    /// <param name="buffer">Byte da spedire</param>
    /// <param name="count">Numero di byte</param>
    public void Send(byte[] buffer, int count)
    {
      // Waits at most 10 ms and then returns either way; if SendToAsync finishes synchronously it
      // returns false without raising Completed, so the wait runs the full 10 ms.
      ManualResetEvent WaitEvent = new ManualResetEvent(false);

      SocketAsyncEventArgs args = new SocketAsyncEventArgs();
      args.RemoteEndPoint = EndPoint;

      args.Completed += delegate (object s, SocketAsyncEventArgs e)
      {
        WaitEvent.Set();
      };
      args.SetBuffer(buffer, 0, count);
      socket.SendToAsync(args);
      WaitEvent.WaitOne(10);
    }

    public void Send(byte[] buffer,int count, IPEndPoint EndPoint)
    {
      // The first send binds the UdpClient to a local port, which is where ReadBytes(ref ...)
      // later finds replies.
      noCoreSocket.Send(buffer, count, EndPoint);
    }

    /// <summary>
    /// Lettura dati da dispositivo
    /// </summary>
    /// <returns>primo byte dall'array dei byte ricevuti</returns>
    public byte ReadByte()
    {
      var timeoutwatch = System.Diagnostics.Stopwatch.StartNew();
      // With no socket the queue is read directly, and Dequeue on an empty queue throws
      // InvalidOperationException.
      if (socket != null)
      {
        while (BufferTemp.Count == 0)
        {
          Receive(ref EndPoint);
          // Checked after a Receive that may itself have waited the whole timeout, so one
          // fruitless receive is usually enough to throw.
          if (timeoutwatch.ElapsedMilliseconds > _ReadTimeout)
          {
            // A fresh socket replaces the old one, which is closed so the receive still pending
            // on it ends.
            socket.Dispose();
            socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            throw new TimeoutException("ReadByte timeout in SocketUDP Exception");
          }
        }
      }
      return BufferTemp.Dequeue();
    }
    public void ReadBytes(byte[] Buffer,int Count)
    {
      var timeoutwatch = System.Diagnostics.Stopwatch.StartNew();
      int Index = 0;
      if (socket != null)
      {

        // A timeout leaves the bytes already copied in Buffer; Buffer must hold at least Count
        // bytes.
        while (Index < Count)
        {
          if (BufferTemp.Count == 0)
            Receive(ref EndPoint);
          if (BufferTemp.Count>0)
          Buffer[Index++] = BufferTemp.Dequeue();
          if (timeoutwatch.ElapsedMilliseconds > _ReadTimeout)
          {
            socket.Dispose();
             socket =new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            throw new TimeoutException("ReadByte in SocketUDP Exception");
          }
        }
      }
    }

    public void ReadBytes(ref byte[] buffer, int Count,ref IPEndPoint EndPoint)
    {
      // Never blocks: returns one whole datagram if one is waiting, otherwise an empty array.
      if (noCoreSocket.Available > 0)
        buffer = noCoreSocket.Receive(ref EndPoint);
      else
        buffer = new byte[0];
    }

    public void DiscardInBuffer()
    {
      // Ends only when ReadByte throws, so with a socket this takes at least ReadTimeout and
      // leaves a new socket behind.
      while (true)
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
      // Afterwards IsOpen is false and Connect must run again before further use.
      if (socket != null)
      {
        socket.Dispose();
        socket = null;
      }
      if (noCoreSocket != null) noCoreSocket.Close();
      noCoreSocket = null;
    }

    public bool IsOpen { get { return socket != null; } }

    private void Receive(ref IPEndPoint EndPoint)
    {
      ManualResetEvent WaitEvent = new ManualResetEvent(false);

      SocketAsyncEventArgs args = new SocketAsyncEventArgs();
      args.RemoteEndPoint = EndPoint;
      args.SetBuffer(ReciveBuffer,0, ReciveBuffer.Length);
      args.Completed += delegate (object s,SocketAsyncEventArgs e)
      {
        WaitEvent.Set();
      };
      socket.ReceiveFromAsync(args);
      // If nothing arrives in time, BytesTransferred is still 0 and nothing is queued.
      WaitEvent.WaitOne(_ReadTimeout);
      for (int i = 0; i < args.BytesTransferred; i++)
      {
        BufferTemp.Enqueue(args.Buffer.ElementAt(args.Offset + i));
      }
    }
  }
}
