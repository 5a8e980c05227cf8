using System.Globalization;
using System.Resources;

namespace QuataRo.FlowCollector.Shared.Sys
{
    /// <summary>
    /// Numbered message texts of the protocol readers, kept in Strings.resx under "S" plus the
    /// number.
    /// </summary>
    public static class Strings
    {
        private static readonly ResourceManager resourceManager = new ResourceManager("QuataRo.FlowCollector.Shared.Sys.Strings", typeof(Strings).Assembly);

        public static string GetResString(int id)
        {
            return resourceManager.GetString("S" + id.ToString(CultureInfo.InvariantCulture)) ?? id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
