/*
 * Attribute holding the operator text that GetCondition returns for a Condition member.
 */
using System;

public class ConditionAttribute : Attribute
{
    public string Text { get; set; }

    public ConditionAttribute(string text)
    {
        this.Text = text;
    }
}
