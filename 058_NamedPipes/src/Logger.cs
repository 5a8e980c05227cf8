/*
 * Process-wide logger: static helpers such as Error or Debug format their arguments and pass the
 * text to WriteLog on one lazily created instance. WriteLog drops messages above the configured
 * level and raises EventAdded for the rest. It then appends a timestamped line to the log file and
 * to Trace under a per-instance lock, renaming the file first when it has grown past a size limit.
 * Configure must run before file output works, because the log file path is set only there.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

public class Logger
{
  /// <summary>
  /// Null until Configure runs. While it is null, the append in WriteLog throws and the exception
  /// is swallowed, so messages reach only EventAdded handlers.
  /// </summary>
  private string LogFile;
  private string ProfileName = "Log";
  /// <summary>
  /// Messages whose level value is greater than this are dropped. The value is Error until
  /// Configure changes it.
  /// </summary>
  private LogLevels MaxLogLevel = LogLevels.Error;
  private string LogPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "QuataRo");
  /// <summary>
  /// Serializes the size check, the rename and the append, so concurrent writers do not interleave
  /// lines or rotate the file twice.
  /// </summary>
  private object thisLock = new object();

  protected Logger()
  {
  }

  public delegate void EventAddedHandler(LogLevels LogLevel, string EventText);

  /// <summary>Raised for each message that passes the level filter.</summary>
  public event EventAddedHandler EventAdded;

  public LogLevels Loglevel => this.MaxLogLevel;

  private static object SerializeLock = new object();
  private static volatile Logger _Instance = null;
  /// <summary>
  /// Uses double-checked creation. The volatile field lets the unlocked null test see a fully built
  /// instance, and the second test inside the lock stops two racing threads from each creating one.
  /// </summary>
  public static Logger Instance
  {
    get
    {
      if (Logger._Instance == null)
      {
        lock (Logger.SerializeLock)
        {
          if (Logger._Instance == null)
            Logger._Instance = new Logger();
        }
      }
      else
        return _Instance;
      return Logger._Instance;
    }
  }

  /// <summary>
  /// Runs under the creation lock so that concurrent Configure calls do not mix their fields. For
  /// example, Configure(dir, "App", level) sets LogFile to dir\App.log and creates dir if it is
  /// missing.
  /// </summary>
  public static void Configure(string LogPath, string ProfileName, LogLevels LogLevel)
  {
    lock (Logger.SerializeLock)
    {
      Logger.Instance.ProfileName = ProfileName;
      Logger.Instance.MaxLogLevel = LogLevel;
      Logger.Instance.LogPath = LogPath;
      Logger.Instance.LogFile = Path.Combine(Logger.Instance.LogPath, string.Format("{0}.log", Logger.Instance.ProfileName));
      PathHelpers.EnsurePathExists(Logger.Instance.LogPath);
    }
  }

  public static void Status(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Status);

  public static void Status<T1>(string MessageText, T1 param1) => Logger.Instance.WriteLog(string.Format(MessageText, param1), LogLevels.Status);

  public static void Error(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Error);

  public static void Error<T1>(string MessageText, T1 param1) => Logger.Instance.WriteLog(string.Format(MessageText, param1), LogLevels.Error);

  public static void Error<T1>(string MessageText, T1 param1, T1 param2) => Logger.Instance.WriteLog(string.Format(MessageText, param1, param2), LogLevels.Error);

  public static void Exception(string location, Exception ex) => Logger.Instance.WriteLog(string.Format("LOCATION: {0}\nEXCEPTION MSG: {1}\nSTACKTRACE: {2}", location, ex.Message, ex.StackTrace), LogLevels.Error);

  public static void Exception(Exception ex) => Logger.Exception(ex.TargetSite.Name, ex);

  public static void CriticalError(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.CriticalError);

  public static void CriticalError<T1>(string MessageText, T1 param1) => Logger.Instance.WriteLog(string.Format(MessageText, param1), LogLevels.CriticalError);

  public static void CriticalError<T1>(string MessageText, T1 param1, T1 param2) => Logger.Instance.WriteLog(string.Format(MessageText, param1, param2), LogLevels.CriticalError);

  public static void Debug(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Debug);

  public static void Debug<T1>(string MessageText, T1 param1) => Logger.Instance.WriteLog(string.Format(MessageText, param1), LogLevels.Debug);

  public static void Debug<T1>(string MessageText, T1 param1, T1 param2) => Logger.Instance.WriteLog(string.Format(MessageText, param1, param2), LogLevels.Debug);

  /// <summary>The message is built only when the debug level is enabled.</summary>
  public static void Debug(Func<string> MessageText)
  {
    if (LogLevels.Debug <= Logger.Instance.MaxLogLevel)
      Logger.Instance.WriteLog(MessageText(), LogLevels.Debug);
  }

  public static void Warning(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Warning);

  public static void Info(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Info);

  public static void Info<T1>(string MessageText, T1 param1) => Logger.Instance.WriteLog(string.Format(MessageText, param1), LogLevels.Info);

  public static void Advice(string MessageText) => Logger.Instance.WriteLog(MessageText, LogLevels.Advice);

  public void WriteLog(string MessageText, LogLevels LogLevel)
  {
    if (LogLevel > this.MaxLogLevel)
      return;
    // Handlers run on the caller's thread, outside the lock. They are raised even when the file
    // write later fails.
    this.EventAdded?.Invoke(LogLevel, MessageText);
    lock (this.thisLock)
    {
      try
      {
        // A file over 104857600 bytes (100 MiB) is renamed with a timestamp inserted before the
        // extension, so App.log becomes App_<timestamp>.log, and an empty file takes the old name.
        // Failures here are ignored, and logging continues into the existing file.
        if (File.Exists(this.LogFile) && new FileInfo(this.LogFile).Length > 104857600L)
        {
          DateTime dateTime;
          File.Move(this.LogFile, this.LogFile.Replace(".log", string.Format("_{0}.log", (dateTime = DateTime.Now).ToString("yyyyMMdd-hhmmss"))));
          File.WriteAllText(this.LogFile, string.Empty, Encoding.Default);
        }
      }
      catch (Exception ex)
      {
      }
      try
      {
        // Trace output is skipped whenever the append throws, because both calls sit in the same
        // try.
        string str = DateTime.Now.ToString() + " - " + MessageText + "\r\n";
        File.AppendAllText(this.LogFile, str, Encoding.Default);
        Trace.WriteLine(str);
      }
      catch
      {
      }
    }
  }
}
