/*
 * Holds the one setting deciding whether parsed log times become local time.
 */
using System;

[Serializable]
public class SapBcmCdrFormat
{
    public bool ToLocalTimeBCM { get; set; }
}
