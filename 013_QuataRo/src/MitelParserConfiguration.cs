/*
 * Holds three serializable option values, each defaulting to false or an empty string.
 */
using System;

[Serializable]
public class MitelParserConfiguration
{
    public bool ExtendedDigitLength { get; set; } = false;
    public bool ExtendedTimeToAnswer { get; set; } = false;
    public string ExtensionPrefix { get; set; } = string.Empty;
}
