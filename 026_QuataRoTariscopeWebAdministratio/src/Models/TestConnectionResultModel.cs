/*
 * Success flag and error message returned when connection settings are checked.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class TestConnectionResultModel
   {
      public bool Success { get; set; }
      public string Message { get; set; }
   }
}
