/*
 * Reports whether a processing run succeeded, fixed at construction.
 */
using System;

public class ProcessCompleteEventArgs : EventArgs
{
    public ProcessCompleteEventArgs(bool isSuccess)
    {
        IsSuccess = isSuccess;
    }

    public bool IsSuccess { get; }
}
