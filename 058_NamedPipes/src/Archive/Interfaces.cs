using System;

namespace QuataRo.Shared.Archive.Interfaces
{
  public interface IUnpacker : IDisposable
  {
    /// <summary>
    /// When destination is an existing folder, every entry is extracted into it; otherwise the
    /// archive's first file is written to the destination path.
    /// </summary>
    void Unpack(string archiveFile, string destination);
  }

  public interface IPacker : IDisposable
  {
    /// <summary>Packs the files and sub-folders of folder into archiveFile, replacing it.</summary>
    void PackFolder(string folder, string archiveFile);
  }
}
