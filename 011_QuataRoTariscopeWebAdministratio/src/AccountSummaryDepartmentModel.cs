/*
 * Holds a department's id, its parent's id and its name. ToString puts the name after a fixed
 * label and leaves it empty when the name is null.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AccountSummaryDepartmentModel
    {
        public int ID { get; set; }
        public int ParentID { get; set; }
        public string Name { get; set; }
        public override string ToString()
        {
            return "Name: " + Name;
        }
    }
}
