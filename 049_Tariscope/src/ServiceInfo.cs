using System.IO;

/// <summary>
/// Profile names the collector knows and the folder, under the common application data, that
/// holds each profile's "profile.xml" and its log.
/// </summary>
public static class ServiceInfo
{
    /// <summary>The profile of the management console.</summary>
    public const string ProfileDefault = "standalone";

    /// <summary>First argument that runs the service in the console: "debug profile".</summary>
    public const string ProfileDebug = "debug";

    /// <summary>First argument that runs the console without the settings pipe: "logprocessor profile".</summary>
    public const string ProfileLogProcessor = "logprocessor";

    public static readonly string ConfigLocation = Path.Combine("QuataRo", "NetFlowCollector");
}
