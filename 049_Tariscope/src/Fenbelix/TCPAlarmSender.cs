/*
 * Runs a TCP listener that accepts clients on a background thread and pushes each message, as
 * ASCII text ending in '@', to every client in its list. The constructors bind and start the
 * listener at once, so clients can wait in the connection backlog until Start launches the accept
 * loop. The accept thread adds to the client list that SendFlowRecord walks and trims. When a
 * write to a client throws, that client is closed and removed during the send.
 */
using System;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Collections.Generic;

namespace Fenbelix
{
    /// <summary>
    /// Host recent flow records on a TCP server
    /// Supporting sending of flow records and system messages 
    /// </summary>
    public class TcpAlarmSender
    {
        TcpListener sender;
        List<TcpClient> clients;
        Thread thrListener;
        /// <summary>
        /// Port used when the parameterless constructor is called.
        /// </summary>
        int port = 10888;
        object syncObj=new object();

        public TcpAlarmSender()
        {
            Init();
        }

        public TcpAlarmSender(int localport)
        {
            port = localport;
            Init();
        }

        private void Init()
        {
            // Binds on all local interfaces. TcpListener.Start throws SocketException if the port
            // is taken, so construction itself can fail.
            sender = new TcpListener(IPAddress.Any, port);
            sender.Start();
            clients = new List<TcpClient>();
        }

        /// <summary>
        /// Starts listening service
        /// </summary>
        public void Start()
        {
            thrListener = new Thread(ThreadListener);
            // As a background thread, a blocked AcceptTcpClient does not keep the process alive at
            // exit.
            thrListener.IsBackground = true;
            thrListener.Start();
        }

        /// <summary>
        /// Terminates recent service connections and the listening service
        /// </summary>
        public void Stop()
        {
            if (thrListener != null && thrListener.ThreadState != ThreadState.Aborted)
            {
                thrListener.Abort();
            }
            
            // Only empties the list; the listener keeps its port.
            clients.Clear();
        }

        /// <summary>
        /// A listening thread to accept new connectons
        /// </summary>
        private void ThreadListener()
        {
            try
            {
                while (true)
                {
                    try
                    {
                        // Blocks until a client connects. The one-second send timeout makes a
                        // stalled client's write fail, and SendFlowRecord then drops that client.
                        TcpClient c1 = sender.AcceptTcpClient();
                        c1.SendTimeout = 1000;
                        clients.Add(c1);
                    }
                    catch (ThreadAbortException)
                    {
                        // An abort ends the loop, while other accept errors are ignored and
                        // accepting continues.
                        return;
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (ThreadAbortException)
            {
            }
        }

        /// <summary>
        /// Sends data to all connected clients
        /// </summary>
        /// <param name="msg">Flow or system message</param>
        public void SendFlowRecord(string msg)
        {
            // Receivers split the stream on '@', so "ok" goes out as the bytes of "ok@". Non-ASCII
            // characters become '?'.
            byte[] toSend = ASCIIEncoding.ASCII.GetBytes(msg + "@");

            // Count is read again on each pass because a drop shrinks the list.
            for (int i = 0; i < clients.Count; i++)
            {
                try
                {
                    // A client that reports it is not connected is skipped but kept.
                    if (clients[i].Connected)
                        clients[i].GetStream().Write(toSend, 0, toSend.Length);
                }
                catch (System.IO.IOException)
                {
                    // After RemoveAt, decrementing i revisits the same index, which now holds the
                    // next client.
                    DropClient(i--);
                }
                catch (SocketException)
                {
                    DropClient(i--);
                }
                catch (Exception)
                {
                    DropClient(i--);
                }
            }
        }

        private void DropClient(int index)
        {
            // Close errors are ignored so that the entry is always removed.
            try { clients[index].Close(); } catch (Exception) { }
            clients.RemoveAt(index);
        }
    }
}
