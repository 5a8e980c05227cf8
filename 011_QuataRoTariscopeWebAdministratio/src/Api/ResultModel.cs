/*
 * Carries one success flag, which is false until set.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class ResultModel
    {
        public bool success { get; set; }
    }
}
