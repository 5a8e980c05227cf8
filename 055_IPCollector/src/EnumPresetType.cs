/// <summary>
/// Lists seven preset choices; Custom, declared first, has underlying value 0.
/// </summary>
public enum EnumPresetType
{
    Custom,
    NFv5Generic,
    NFv9Generic,
    IPFIXGeneric,
    NFv5All,
    NFv9All,
    IPFIXAll
}
