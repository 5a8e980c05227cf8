/// <summary>
/// Lists three storage choices; values follow declaration order, so MsSql is 0.
/// </summary>
public enum EnumStorageType
{
    MsSql,
    MySql,
    TextFile
}
