using System;
using System.Net;
using System.Net.Sockets;

/// <summary>
/// One received datagram: its bytes, how many of them were filled and who sent it.
/// </summary>
public class UDPPacketBuffer
{
    public const int BUFFER_SIZE = 65536;

    public byte[] Data = new byte[BUFFER_SIZE];

    public int DataLength;

    public EndPoint RemoteEndPoint = new IPEndPoint(IPAddress.Any, 0);
}

/// <summary>
/// Receives UDP datagrams on a port of every local address and hands each one, in its own
/// buffer, to PacketReceived on a pool thread.
/// </summary>
public abstract class UDPServer
{
    private readonly int port;
    private Socket socket;
    private volatile bool shutdown;

    protected UDPServer(int port)
    {
        this.port = port;
    }

    protected abstract void PacketReceived(UDPPacketBuffer buffer);

    protected virtual void PacketSent(UDPPacketBuffer buffer, int Size)
    {
    }

    public void Start()
    {
        shutdown = false;
        socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
        socket.Bind(new IPEndPoint(IPAddress.Any, port));
        BeginReceive();
    }

    public void Stop()
    {
        shutdown = true;
        if (socket != null)
        {
            socket.Close();
            socket = null;
        }
    }

    private void BeginReceive()
    {
        Socket current = socket;
        if (shutdown || current == null) return;
        UDPPacketBuffer buffer = new UDPPacketBuffer();
        try
        {
            current.BeginReceiveFrom(buffer.Data, 0, buffer.Data.Length, SocketFlags.None, ref buffer.RemoteEndPoint, EndReceive, buffer);
        }
        catch (ObjectDisposedException)
        {
        }
    }

    private void EndReceive(IAsyncResult result)
    {
        Socket current = socket;
        if (shutdown || current == null) return;
        UDPPacketBuffer buffer = (UDPPacketBuffer)result.AsyncState;
        try
        {
            buffer.DataLength = current.EndReceiveFrom(result, ref buffer.RemoteEndPoint);
        }
        catch (ObjectDisposedException)
        {
            return;
        }
        catch (SocketException)
        {
            buffer.DataLength = 0;
        }

        // The next receive is posted before this packet is handled, so packets keep arriving
        // while it is parsed.
        BeginReceive();
        if (buffer.DataLength > 0)
        {
            PacketReceived(buffer);
        }
    }
}
