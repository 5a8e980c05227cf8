namespace QuataRo.Shared.Archive.Enums
{
  /// <summary>
  /// Archive formats. Names that callers spell differently for the same format share its value;
  /// TariscopeArch is the TAR archive that the maintenance archiving writes.
  /// </summary>
  public enum ArchiveType
  {
    Zip = 0,
    ZIP = Zip,
    TAR = 1,
    TariscopeArch = TAR,
  }
}
