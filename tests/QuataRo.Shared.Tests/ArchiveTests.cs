/*
 * Packs a temporary folder holding calls.csv and sub/IPv4Traffic.csv with PackerFactory packers
 * and unpacks it with UnpackerFactory unpackers, checking the text of each file. The round trip
 * pairs ZIP with Zip and TAR with TariscopeArch. A second theory unpacks a one-file archive to a
 * file path instead of a folder.
 */
using System;
using System.IO;
using QuataRo.Shared.Archive;
using QuataRo.Shared.Archive.Enums;
using QuataRo.Shared.Archive.Interfaces;
using Xunit;

namespace SharedLibraryTests
{
  public class ArchiveTests : IDisposable
  {
    private readonly string root = Path.Combine(Path.GetTempPath(), "qs-arc-" + Guid.NewGuid().ToString("N"));

    public ArchiveTests()
    {
      Directory.CreateDirectory(Path.Combine(root, "in", "sub"));
      File.WriteAllText(Path.Combine(root, "in", "calls.csv"), "a,b\n1,2\n");
      File.WriteAllText(Path.Combine(root, "in", "sub", "IPv4Traffic.csv"), "x\n");
    }

    public void Dispose()
    {
      Directory.Delete(root, true);
    }

    [Theory]
    [InlineData(ArchiveType.ZIP, ArchiveType.Zip)]
    [InlineData(ArchiveType.TAR, ArchiveType.TariscopeArch)]
    public void FolderRoundTrips(ArchiveType packAs, ArchiveType unpackAs)
    {
      string archive = Path.Combine(root, "data.arc");
      string output = Path.Combine(root, "out");
      Directory.CreateDirectory(output);

      // The using blocks dispose the packer before the unpacker opens the same archive file.
      using (IPacker packer = PackerFactory.GetPacker(packAs))
        packer.PackFolder(Path.Combine(root, "in"), archive);
      using (IUnpacker unpacker = UnpackerFactory.GetUnpacker(unpackAs))
        unpacker.Unpack(archive, output);

      Assert.Equal("a,b\n1,2\n", File.ReadAllText(Path.Combine(output, "calls.csv")));
      // The nested file shows that the sub folder is kept in the archive and recreated on unpack.
      Assert.Equal("x\n", File.ReadAllText(Path.Combine(output, "sub", "IPv4Traffic.csv")));
    }

    [Theory]
    [InlineData(ArchiveType.Zip)]
    [InlineData(ArchiveType.TAR)]
    public void UnpackToAFilePathWritesTheFirstFile(ArchiveType type)
    {
      // Removing sub leaves calls.csv as the only file, so the first file in the archive is known.
      Directory.Delete(Path.Combine(root, "in", "sub"), true);
      string archive = Path.Combine(root, "one.arc");
      string target = Path.Combine(root, "cdr.txt");
      using (IPacker packer = PackerFactory.GetPacker(type))
        packer.PackFolder(Path.Combine(root, "in"), archive);

      // The target is a file path, not a folder, so the unpacker writes that first file's content
      // to it.
      using (IUnpacker unpacker = UnpackerFactory.GetUnpacker(type))
        unpacker.Unpack(archive, target);

      Assert.Equal("a,b\n1,2\n", File.ReadAllText(target));
    }
  }
}
