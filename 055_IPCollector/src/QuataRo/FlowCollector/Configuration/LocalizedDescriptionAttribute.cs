using System.ComponentModel;

namespace QuataRo.FlowCollector.Configuration
{
    /// <summary>
    /// The constructor argument is a resource key; the text is looked up once in EnumsDescriptions
    /// under "Enum_" plus that key. A missing entry gives an empty string.
    /// </summary>
    public sealed class LocalizedDescriptionAttribute : DescriptionAttribute
    {
        private bool isLocalized;

        public LocalizedDescriptionAttribute(string resourceName) : base(resourceName)
        {
        }

        public override string Description
        {
            get
            {
                if (!isLocalized)
                {
                    DescriptionValue = EnumsDescriptions.ResourceManager.GetString("Enum_" + DescriptionValue) ?? string.Empty;
                    isLocalized = true;
                }
                return DescriptionValue;
            }
        }
    }
}
