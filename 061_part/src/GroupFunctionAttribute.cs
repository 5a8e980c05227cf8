/*
 * Read-only attribute holding the aggregate keyword that GetText returns for a GroupFunction.
 */
using System;

public class GroupFunctionAttribute : Attribute
{
    public string Text { get; }

    public GroupFunctionAttribute(string text)
    {
        Text = text;
    }
}
