namespace QuataRo.Tariscope.WebAdministration.Export
{
    /// <summary>
    /// A grid manager that can be exported: it holds the format that its table answers for.
    /// </summary>
    public interface IExport
    {
        ExportTo Format { get; set; }
    }
}
