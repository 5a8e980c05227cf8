/*
 * ToString returns only the detailed text, while Message keeps the short text passed to the base
 * constructor.
 */
using System;

public class ScriptCompileException : Exception
{
    private readonly string p_DetailMessage;

    public ScriptCompileException(string Message, string DetailedMessage)
        : base(Message)
    {
        p_DetailMessage = DetailedMessage;
    }

    public override string ToString()
    {
        return p_DetailMessage;
    }
}
