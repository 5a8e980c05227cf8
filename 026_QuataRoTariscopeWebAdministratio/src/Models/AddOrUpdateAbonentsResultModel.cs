/*
 * Plain result holder with counts of added, updated and loaded records and a success flag.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class AddOrUpdateAbonentsResultModel
   {
      public int Added { get; set; }
      public int Updated { get; set; }
      public int Loaded { get; set; }
      public bool IsSuccess { get; set; }
   }
}
