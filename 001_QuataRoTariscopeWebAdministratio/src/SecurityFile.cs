/*
 * Keeps an encrypted log. Write stamps a message with the local time and an IP address and queues
 * it. A thread-pool worker encrypts the line and appends it under a shared lock. Read decrypts the
 * file line by line.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.SimpleEncryption
{
  public static class SecurityFile
  {
    public static object LockObject = new object();

    public static void Write(string path, string message, string ip)
    {
      var callBack = new WaitCallback(Do);
      var state = new State();
      state.FilePath = path;
      state.Line = "[" + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString() + " | " + ip + "] - " + message;
      // Write returns before the line reaches disk, and the thread pool does not fix the order of
      // queued lines.
      ThreadPool.QueueUserWorkItem(callBack, state);
    }

    public static string Read(string FilePath, string KeyPath)
    {
      var sb = new StringBuilder();
      using (var dec = new Decryptor(KeyPath))
      {
        foreach (var item in File.ReadAllLines(FilePath))
        {
          // Each line of the file is one Base64 ciphertext, as written by Do.
          sb.Append(Encoding.UTF8.GetString(dec.DecryptBytes(Convert.FromBase64String(item))));
          sb.Append(Environment.NewLine);
        }
      }
      return sb.ToString();
    }

    private static void Do(object state)
    {
      // The lock stops concurrent workers from creating or appending to the file at the same time.
      lock (LockObject)
      {
        var info = state as State;
        if (!File.Exists(info.FilePath))
        {
          try
          {
            using (var f = File.Create(info.FilePath))
              f.Close();
          }
          catch { /* Ignored*/ }
        }

        // Failures are swallowed here, so a lost line leaves no trace.
        try
        {
          using (var sw = File.AppendText(info.FilePath))
          {
            sw.WriteLine(Encryptor.Encrypt(info.Line));
          }
        }
        catch { /* Ignored*/ }
      }
    }
  }

  public class State
  {
    public string FilePath { get; set; }

    public string Line { get; set; }
  }
}
