/*
 * Carries the exception from a failed run to Error event handlers.
 */
using System;

public class ProcessErrorEventArgs : EventArgs
{
    public ProcessErrorEventArgs(Exception exception)
    {
        ProcessError = exception;
    }

    public Exception ProcessError { get; }
}
