namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    /// <summary>
    /// One element of a restriction class; nothing reads or sets any of its values yet.
    /// </summary>
    public class RestrictionClassesElementModel
    {
    }
}
