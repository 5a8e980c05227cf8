namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Positions of the columns in the categories export (CategoriesManager.ColumnHeaders).
    /// </summary>
    public enum ExportableCategoriesPos
    {
        ID = 0,
        Name = 1,
        Description = 2
    }
}
