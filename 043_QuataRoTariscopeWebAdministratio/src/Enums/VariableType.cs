namespace QuataRo.Tariscope.WebAdministration.Reporting.Enums
{
    /// <summary>
    /// Values are explicit, so a new member must not reuse an existing number.
    /// </summary>
    public enum VariableType
    {
        /// <summary>
        /// Corrisponde a tipo System.String
        /// </summary>
        Text = 0,
        /// <summary>
        /// Corrisponde a tipo System.Decimal
        /// </summary>
        Number = 1,
        /// <summary>
        /// Corrisponde a tipo System.DateTime
        /// </summary>
        Date = 2,
        /// <summary>
        /// Corrisponde a tipo System.Bool
        /// </summary>
        Bool = 3,
        /// <summary>
        /// Corrisponde ad un elenco di valori System.String
        /// </summary>
        List = 4
    }
}
