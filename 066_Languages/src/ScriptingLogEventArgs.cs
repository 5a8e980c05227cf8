/*
 * Carries one log message and its level to handlers of the host's Log event.
 */
using System;

public class ScriptingLogEventArgs : EventArgs
{
    public ScriptingLogEventArgs(string message, LogLevels logLevel)
    {
        Message = message;
        LogLevel = logLevel;
    }

    public string Message { get; }

    public LogLevels LogLevel { get; }
}
