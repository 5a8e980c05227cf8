/*
 * Attaches SQL aggregate keyword text to a GroupFunction member, which GetText reads back.
 */
using System;

namespace QuataRo.Shared.ViewModels
{
    public class GroupFunctionAttribute : Attribute
    {
        public string Text { get; }

        public GroupFunctionAttribute(string text)
        {
            Text = text;
        }
    }
}
