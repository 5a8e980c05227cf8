/// <summary>
/// Log levels of the global Logger. A lower value is more severe: a message is written when its
/// level is at or below the configured level. Names that callers spell differently for the same
/// level share its value.
/// </summary>
public enum LogLevels
{
  CriticalError = 0,
  Error = 1,
  Warning = 2,
  Warnings = Warning,
  Status = 3,
  Notice = Status,
  Info = 4,
  Information = Info,
  Advice = 5,
  Debug = 6,
  DEBUG = Debug,
  LogLevelDebug = Debug,
  Trace = 7,
  All = 8,
  FULL = All,
}
