/*
 * Server end of a Windows named pipe that accepts many clients. Start runs Listen on its own
 * thread. Listen repeatedly creates a new pipe instance, blocks until a client connects, adds a
 * Client record to the shared list and starts a ClientListen thread for it. Each ClientListen
 * thread raises MessageReceived with the sending client and ASCII-decoded chunks until the pipe
 * closes, then closes its handle and stream and removes the record. SendMessage broadcasts to
 * every listed client, and all list access holds the list's monitor.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace NamedPipes
{
  public class Server
  {
    public delegate void MessageReceivedHandler(Server.Client client, string message);

    /// <summary>
    /// One connected pipe instance. The handle and the FileStream wrapping it are closed by that
    /// client's ClientListen thread when reading ends.
    /// </summary>
    public class Client
    {
      public SafeFileHandle handle;
      public FileStream stream;
    }

    private Server.MessageReceivedHandler MessageReceivedEvent;
    private string pipeName;
    private Thread listenThread;
    private bool listening;
    /// <summary>
    /// Shared by the listen thread, the per-client threads and SendMessage, and accessed only under
    /// its own monitor.
    /// </summary>
    private List<Server.Client> clients;

    public Server() => this.clients = new List<Server.Client>();

    /// <summary>
    /// Uses the same compare-exchange loop as the client's event, retrying until no other thread
    /// has changed the delegate field in between.
    /// </summary>
    public event Server.MessageReceivedHandler MessageReceived
    {
      add
      {
        Server.MessageReceivedHandler current = this.MessageReceivedEvent;
        Server.MessageReceivedHandler previous;
        do
        {
          previous = current;
          Server.MessageReceivedHandler updated = (Server.MessageReceivedHandler) Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange<Server.MessageReceivedHandler>(ref this.MessageReceivedEvent, updated, previous);
        }
        while (current != previous);
      }
      remove
      {
        Server.MessageReceivedHandler current = MessageReceivedEvent;
        Server.MessageReceivedHandler previous;
        do
        {
          previous = current;
          Server.MessageReceivedHandler updated = (Server.MessageReceivedHandler) Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange<Server.MessageReceivedHandler>(ref MessageReceivedEvent, updated, previous);
        }
        while (current != previous);
      }
    }

    public string PipeName
    {
      get
      {
			  return this.pipeName;
      }
			// Takes a bare name and stores the full local pipe path, which the getter returns as
			// is.
			set=> pipeName = @"\\.\pipe\" + value;
        
    }

    public bool Running => this.listening;

    public void Start()
    {
      this.listenThread = new Thread(new ThreadStart(this.Listen));
      this.listenThread.Name = "NamedPipe_Listen";
      // Set before the thread starts so that the first loop test in Listen sees true.
      this.listening = true;
      this.listenThread.Start();
    }

    public void Stop()
    {
      try
      {
        if (this.listenThread == null)
          return;
        // Listen checks this flag only between connections, so a pending ConnectNamedPipe keeps
        // waiting. Marking the thread as background lets the process exit without it.
        this.listening = false;
        this.listenThread.IsBackground = true;
      }
      catch
      {
      }
    }

    private void Listen()
    {
      try
      {
        while (this.listening)
        {
          // A fresh instance is created for every client, so the next client can connect while
          // earlier ones are being served. An invalid handle ends the listener.
          SafeFileHandle safeFileHandle = Server.CreateNamedPipe(this.PipeName, 1073741827U, 0U, 255U, 4096U, 4096U, 0U, IntPtr.Zero);
          if (safeFileHandle.IsInvalid)
            break;
          // Blocks until a client connects; a zero result stops the listener rather than retrying,
          // unless the client had already connected before the call.
          int connected = Server.ConnectNamedPipe(safeFileHandle, IntPtr.Zero);
          if (connected == 0 && Marshal.GetLastWin32Error() != 535)
          {
            safeFileHandle.Close();
            break;
          }
          NamedPipes.Server.Client client = new NamedPipes.Server.Client();
          client.handle = safeFileHandle;
          client.stream = new FileStream(client.handle, FileAccess.ReadWrite, 4096, true);
          Thread thread;
          List<Server.Client> clients;
          // Works like a lock statement on the list: Monitor.Exit in the finally block releases it
          // even if Add throws.
          Monitor.Enter(clients = this.clients);
          try
          {
            this.clients.Add(client);
          }
          finally
          {
            Monitor.Exit(clients);
          }
          // Each client gets its own thread, so a slow handler for one client does not block reads
          // from the others.
          thread = new Thread(new ParameterizedThreadStart(this.ClientListen));
          thread.Start(client);
        }
      }
      catch (ThreadAbortException ex)
      {
      }
    }

    private void ClientListen(object data)
    {
      Server.Client client = (Server.Client) data;
      byte[] buffer = new byte[4096];
      ASCIIEncoding asciiEncoding = new ASCIIEncoding();
      while (true)
      {
        int bytesRead = 0;
        try
        {
          // Reads chunks of up to 4096 bytes, so a longer message reaches handlers in several
          // calls. A zero-byte read or an exception ends the loop for this client.
          bytesRead = client.stream.Read(buffer, 0, 4096);
        }
        catch
        {
          break;
        }
        if (bytesRead != 0)
        {
          if (this.MessageReceivedEvent != null)
            this.MessageReceivedEvent(client, asciiEncoding.GetString(buffer, 0, bytesRead));
        }
        else
          break;
      }
      // Cleanup runs whichever way the loop ended, so the record leaves the list only after its
      // stream and handle are closed.
      client.stream.Close();
      client.handle.Close();
      List<Server.Client> clients;
      Monitor.Enter(clients = this.clients);
      try
      {
        this.clients.Remove(client);
      }
      finally
      {
        Monitor.Exit(clients);
      }
    }

    public void SendMessage(string message)
    {
      List<Server.Client> clients;
      Monitor.Enter(clients = this.clients);
      try
      {
        ASCIIEncoding asciiEncoding = new ASCIIEncoding();
        byte[] bytes = asciiEncoding.GetBytes(message);
        // Holding the list lock for the whole broadcast stops clients from being added or removed
        // mid-loop. A write that throws ends the loop, skips the remaining clients and propagates
        // to the caller.
        foreach (Server.Client client in this.clients)
        {
          client.stream.Write(bytes, 0, bytes.Length);
          client.stream.Flush();
        }
      }
      finally
      {
        Monitor.Exit(clients);
      }
    }

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern SafeFileHandle CreateNamedPipe(
      string p0,
      uint p1,
      uint p2,
      uint p3,
      uint p4,
      uint p5,
      uint p6,
      IntPtr p7);

    [DllImport("kernel32.dll", SetLastError = true)]
	private static extern int ConnectNamedPipe(SafeFileHandle p0, IntPtr p1);
  }
}
