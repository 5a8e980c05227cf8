/*
 * Wraps a newly added record; handlers may set Cancel or Deferred, both false initially.
 */
using System;

public class ItemAddedEventArgs : EventArgs
{
    public ItemAddedEventArgs(object newItem)
    {
        NewItem = newItem;
    }

    public bool Cancel { get; set; } = false;

    public bool Deferred { get; set; } = false;

    public object NewItem { get; }
}
