namespace QuataRo.Tariscope.WebAdministration.Export
{
    /// <summary>
    /// The file format a grid is exported to; none is the on-screen view, before any export.
    /// </summary>
    public enum ExportTo
    {
        none = 0,
        Excel,
        Html,
        Csv,
        Pdf
    }
}
