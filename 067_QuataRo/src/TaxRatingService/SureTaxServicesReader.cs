using System.IO;
using OfficeOpenXml;
using TaxRatingService.DbModel;

namespace TaxRatingService
{
    /// <summary>
    /// Imports tax service codes from the first sheet of an .xlsx file: code in the first column,
    /// description in the second, from the second row on. Codes read twice are stored once.
    /// </summary>
    public class SureTaxServicesReader
    {
        public void Read(string path)
        {
            var db = new DBModel();
            using (var package = new ExcelPackage(new FileInfo(path)))
            {
                var sheet = package.Workbook.Worksheets[1];
                if (sheet.Dimension == null)
                    return;
                for (int row = 2; row <= sheet.Dimension.End.Row; row++)
                {
                    var key = sheet.Cells[row, 1].Text.Trim();
                    if (key.Length == 0)
                        continue;
                    db.AddSTService(key, sheet.Cells[row, 2].Text.Trim());
                }
            }
            db.DeleteDuplicatesFromServices();
        }
    }
}
