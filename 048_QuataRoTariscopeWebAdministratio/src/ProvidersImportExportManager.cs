/*
 * Moves call-provider data between the database and XML files, with DAL.ProvidersManager
 * converting to and from a DataSet. Export writes one provider's DataSet together with its schema.
 * Both Import overloads read a DataSet with its schema and pass it to the DAL, and ImportURL
 * downloads an .xml or .zip file and feeds its content to the stream overload.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Archive;
using QuataRo.Shared.Archive.Enums;
using QuataRo.Tariscope.DAL;
using System;
using System.Data;
using System.IO;
using System.Net;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ProvidersImportExportManager
    {
        public string ConnectionString { get; set; }

        public void Export(int CallProviderID, string FileName)
        {
            var xmlds = new DAL.ProvidersManager().Export(Settings.TariscopeSettings.Connection.GetConnection(), CallProviderID);
            using (var sw = File.CreateText(FileName))
            {
                xmlds.WriteXml(sw, XmlWriteMode.WriteSchema);
                sw.Close();
            }
        }

        public void Import(string FileName)
        {
            DataSet ds = new DataSet();
            using (var sw = File.OpenText(FileName))
            {
                ds.ReadXml(sw, XmlReadMode.ReadSchema);
            }
            new DAL.ProvidersManager().Import(Settings.TariscopeSettings.Connection.GetConnection(), ds);
        }

        public void Import(Stream xmlstream)
        {
            DataSet ds = new DataSet();
            // Rewinds so that a stream just filled, as in ImportURL, is read from the start; the
            // stream must therefore be seekable.
            xmlstream.Position = 0;
            ds.ReadXml(xmlstream, XmlReadMode.ReadSchema);
            new DAL.ProvidersManager().Import(Settings.TariscopeSettings.Connection.GetConnection(), ds);
        }

        public void ImportURL(string URL)
        {
            try
            {
                var uri = new Uri(URL);
                var data = new WebClient { Proxy = WebRequest.GetSystemWebProxy() }.DownloadData(uri);
                // The extension of the URL path chooses the handling and is compared
                // case-sensitively, so ".XML" falls through to the invalid-type exception.
                var ext = Path.GetExtension(uri.AbsolutePath);
                if (ext == ".xml")
                {
                    Import(new MemoryStream(data));
                }
                else if (ext == ".zip")
                {
                    using (var stream_zip = new MemoryStream(data))
                    {
                        // The temp folder gets a unique name by creating a temp file, deleting it
                        // and creating a directory under the same name.
                        var temp_zip = Path.GetTempFileName();
                        var temp_folder = Path.GetTempFileName();
                        File.Delete(temp_folder);
                        Directory.CreateDirectory(temp_folder);

                        using (var zip_file = File.Create(temp_zip))
                        {
                            zip_file.Write(stream_zip.ToArray());
                            // Closing before unpacking flushes the archive to disk and releases
                            // the file for the unpacker.
                            zip_file.Close();
                            using (var unpacker = UnpackerFactory.GetUnpacker(ArchiveType.ZIP))
                            {
                                unpacker.Unpack(temp_zip, temp_folder);
                                var dir = new DirectoryInfo(temp_folder);
                                // Only the first file the directory lists is imported; an archive
                                // that unpacks no files throws here.
                                using (var stream_xml = new MemoryStream(File.ReadAllBytes(dir.GetFiles()[0].FullName)))
                                {
                                    Import(stream_xml);
                                }
                            }

                        }
                    }
                }
                else
                    throw  new InvalidDataException("invalid file type");
            }
            catch { throw; }
        }
    }
}
