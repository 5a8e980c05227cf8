namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// One value of a user dictionary; Type names the dictionary it belongs to.
    /// </summary>
    public class DictionaryModel
    {
        public int ID { get; set; }
        public string Type { get; set; }
        public string Value { get; set; }
    }
}
