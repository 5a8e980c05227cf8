/*
 * Downloads a URL into a fresh temp file and returns that file's path. When asked, it also treats
 * the file as a zip and returns the first file unpacked into a new, randomly named temp folder.
 * Any failure during unpacking is logged, and the path of the raw download is returned instead.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    using QuataRo.Shared.Archive;
    using QuataRo.Shared.Archive.Enums;
    using QuataRo.Shared.Archive.Interfaces;

    using System;
    using System.IO;
    using System.Net;

    public class FileDownloaderManager
    {
        public string GetFile(string URL, bool IsArchive)
        {
            string _tmp = Path.GetTempFileName();

            using (WebClient _client = new WebClient())
            {
                _client.DownloadFile(URL, _tmp);
            }

            if (IsArchive)
            {
                try
                {
                    string _decompressedFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

                    if (Directory.Exists(_decompressedFolder) == false)
                    {
                        Directory.CreateDirectory(_decompressedFolder);
                    }

                    using (IUnpacker unpacker = UnpackerFactory.GetUnpacker(ArchiveType.Zip))
                    {
                        unpacker.Unpack(_tmp, _decompressedFolder);
                    }

                    // GetFiles()[0] takes whichever entry the listing yields first. If the archive
                    // holds no files, the index throws, the catch handles it, and the caller gets
                    // the undecompressed download back.
                    return new DirectoryInfo(_decompressedFolder).GetFiles()[0].FullName;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    return _tmp;
                }
            }
            else
            {
                return _tmp;
            }
        }
    }
}
