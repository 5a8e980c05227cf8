/*
 * Pairs a file name with the file's full content as a byte array.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DowmloadFileModel
    {
        public string Name { get; set; }
        public byte[] Content { get; set; }
    }
}
