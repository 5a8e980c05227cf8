namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    /// <summary>
    /// One restriction class of a device inside its group: the class's name and code, and the
    /// names of the categories it restricts.
    /// </summary>
    public class RestrictionClassesElementModel
    {
        public int ID { get; set; }

        public string Name { get; set; }

        public string Class { get; set; }

        public string Categories { get; set; }
    }
}
