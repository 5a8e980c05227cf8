using System;
using System.IO;
using System.IO.Compression;
using QuataRo.Shared.Archive.Enums;
using QuataRo.Shared.Archive.Interfaces;
#if NET
using System.Formats.Tar;
#endif

namespace QuataRo.Shared.Archive
{
  public static class UnpackerFactory
  {
    public static IUnpacker GetUnpacker(ArchiveType type)
    {
      switch (type)
      {
        case ArchiveType.Zip:
          return new ZipArchiver();
        case ArchiveType.TAR:
          return new TarArchiver();
        default:
          throw new NotSupportedException(string.Format("Archive type {0} is not supported", type));
      }
    }
  }

  public static class PackerFactory
  {
    public static IPacker GetPacker(ArchiveType type)
    {
      switch (type)
      {
        case ArchiveType.Zip:
          return new ZipArchiver();
        case ArchiveType.TAR:
          return new TarArchiver();
        default:
          throw new NotSupportedException(string.Format("Archive type {0} is not supported", type));
      }
    }
  }

  internal sealed class ZipArchiver : IPacker, IUnpacker
  {
    public void PackFolder(string folder, string archiveFile)
    {
      if (File.Exists(archiveFile))
        File.Delete(archiveFile);
      ZipFile.CreateFromDirectory(folder, archiveFile);
    }

    public void Unpack(string archiveFile, string destination)
    {
      if (Directory.Exists(destination))
      {
#if NET
        ZipFile.ExtractToDirectory(archiveFile, destination, true);
#else
        ZipFile.ExtractToDirectory(archiveFile, destination);
#endif
        return;
      }
      using (ZipArchive zip = ZipFile.OpenRead(archiveFile))
      {
        foreach (ZipArchiveEntry entry in zip.Entries)
        {
          // Folder entries have an empty name.
          if (entry.Name.Length == 0)
            continue;
          entry.ExtractToFile(destination, true);
          return;
        }
      }
      throw new InvalidDataException("The archive holds no file: " + archiveFile);
    }

    public void Dispose()
    {
    }
  }

  internal sealed class TarArchiver : IPacker, IUnpacker
  {
    public void PackFolder(string folder, string archiveFile)
    {
#if NET
      if (File.Exists(archiveFile))
        File.Delete(archiveFile);
      TarFile.CreateFromDirectory(folder, archiveFile, false);
#else
      throw new NotSupportedException("TAR archives are supported on .NET 10 only");
#endif
    }

    public void Unpack(string archiveFile, string destination)
    {
#if NET
      if (Directory.Exists(destination))
      {
        TarFile.ExtractToDirectory(archiveFile, destination, true);
        return;
      }
      using (FileStream stream = File.OpenRead(archiveFile))
      using (TarReader reader = new TarReader(stream))
      {
        TarEntry entry;
        while ((entry = reader.GetNextEntry()) != null)
        {
          if (entry.EntryType == TarEntryType.RegularFile || entry.EntryType == TarEntryType.V7RegularFile)
          {
            entry.ExtractToFile(destination, true);
            return;
          }
        }
      }
      throw new InvalidDataException("The archive holds no file: " + archiveFile);
#else
      throw new NotSupportedException("TAR archives are supported on .NET 10 only");
#endif
    }

    public void Dispose()
    {
    }
  }
}
