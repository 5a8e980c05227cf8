/*
 * Client end of a Windows named pipe. Connect opens the pipe by path through CreateFile, wraps the
 * handle in a FileStream and starts a thread running Read. Read raises MessageReceived with each
 * chunk of up to 4096 bytes, decoded as ASCII, until the server closes the pipe or a read fails.
 * It then clears Connected and closes the stream and the handle. SendMessage writes on the same
 * stream from the caller's thread.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace NamedPipes
{
  public class Client
  {
    public delegate void MessageReceivedHandler(string message);

    private Client.MessageReceivedHandler MessageReceivedEvent;
    private string pipeName;
    private FileStream pipeStream;
    private SafeFileHandle hPipe;
    private Thread readThread;
    private bool isConnected;

    /// <summary>
    /// Adds and removes handlers without a lock. Each loop retries Combine or Remove until no other
    /// thread has replaced the delegate between the read and the compare-exchange.
    /// </summary>
    public event Client.MessageReceivedHandler MessageReceived
    {
      add
      {
        Client.MessageReceivedHandler current = this.MessageReceivedEvent;
        Client.MessageReceivedHandler previous;
        do
        {
          previous = current;
          Client.MessageReceivedHandler updated = (Client.MessageReceivedHandler) Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange<Client.MessageReceivedHandler>(ref this.MessageReceivedEvent, updated, previous);
        }
        while (current != previous);
      }
      remove
      {
        Client.MessageReceivedHandler current = MessageReceivedEvent;
        Client.MessageReceivedHandler previous;
        do
        {
          previous = current;
          Client.MessageReceivedHandler updated = (Client.MessageReceivedHandler) Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange<Client.MessageReceivedHandler>(ref MessageReceivedEvent, updated, previous);
        }
        while (current != previous);
      }
    }

    public bool Connected => this.isConnected;

    public string PipeName
    {
      get
      {
				return pipeName;
      }
			// The setter takes a bare name and stores the full local pipe path, so assigning the
			// getter's value back would add the prefix twice.
			set=>pipeName = @"\\.\pipe\" + value;
        
    }

    public void Connect()
    {
      this.hPipe = Client.CreateFile(this.PipeName, 3221225472U, 0U, IntPtr.Zero, 3U, 1073741824U, IntPtr.Zero);
      // If the pipe cannot be opened, for example because no server is listening, Connect returns
      // without starting the read thread and Connected stays false.
      if (this.hPipe.IsInvalid)
        return;
      this.pipeStream = new FileStream(this.hPipe, FileAccess.ReadWrite, 4096, true);
      this.isConnected = true;
      this.readThread = new Thread(new ThreadStart(this.Read));
      this.readThread.Start();
    }

    public void Read()
    {
      // The stream is created in Connect before the read thread starts, so SendMessage can be
      // called straight after Connect.
      byte[] buffer = new byte[4096];
      ASCIIEncoding asciiEncoding = new ASCIIEncoding();
      while (true)
      {
        int bytesRead = 0;
        try
        {
          // A message longer than 4096 bytes reaches handlers in several calls, so handlers cannot
          // assume one call per message.
          bytesRead = this.pipeStream.Read(buffer, 0, 4096);
        }
        catch
        {
          break;
        }
        // A zero-byte read means the server end has closed the pipe.
        if (bytesRead != 0)
        {
          if (this.MessageReceivedEvent != null)
            this.MessageReceivedEvent(asciiEncoding.GetString(buffer, 0, bytesRead));
        }
        else
          break;
      }
      this.isConnected = false;
      this.pipeStream.Close();
      this.hPipe.Close();
    }

    public void SendMessage(string message)
    {
      ASCIIEncoding asciiEncoding = new ASCIIEncoding();
      // Characters outside ASCII are sent as '?'. No length or delimiter is added, so the receiver
      // sees raw text only.
      byte[] bytes = asciiEncoding.GetBytes(message);
      this.pipeStream.Write(bytes, 0, bytes.Length);
      this.pipeStream.Flush();
    }

    [DllImport("kernel32.dll", SetLastError = true)]
	private static extern SafeFileHandle CreateFile(string p0, uint p1, uint p2, IntPtr p3, uint p4, uint p5, IntPtr p6);
  }
}
