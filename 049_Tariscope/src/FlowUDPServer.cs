/*
 * Turns the UDPServer base callbacks into events: each received packet is logged and passed to
 * DataArrival, each send is reported to DataSent, and the constructor's port can be read back.
 */
using System.Net.Sockets;

public class FlowUDPServer : UDPServer
{
    public delegate void DataArrivalEventHandler(UDPPacketBuffer buffer);

    public delegate void DataSentEventHandler(UDPPacketBuffer buffer, int bytesSent);

    public event DataArrivalEventHandler DataArrival;

    public event DataSentEventHandler DataSent;

    private int PortNumber;

    internal FlowUDPServer(int port)
        : base(port)
    {
        PortNumber = port;
    }

    protected override void PacketReceived(UDPPacketBuffer buffer)
    {
        // With no subscriber, the packet is neither logged nor forwarded.
        if (DataArrival != null)
        {
            Logger.Debug("New packet received: Length {0}, from: {1}", buffer.DataLength.ToString(), buffer.RemoteEndPoint.ToString());
            DataArrival(buffer);
        }
    }

    protected override void PacketSent(UDPPacketBuffer buffer, int Size)
    {
        if (DataSent != null)
        {
            DataSent(buffer, Size);
        }
    }

    public void Start()
    {
        // Calls the base Start directly.
        base.Start();
    }

    public void Stop()
    {
        base.Stop();
    }

    public int Port
    {
        get { return PortNumber; }
    }
}
