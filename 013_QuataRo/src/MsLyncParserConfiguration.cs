/*
 * Serializable options that decide how the Lync parser shortens user URIs and whose name a
 * transferred call is charged to.
 */
using System;

[Serializable]
public class MsLyncParserConfiguration
{
    public bool UseFullUri { get; set; }

    public bool ChargeTransfersToInitiator { get; set; }
}
