/*
 * Describes a saved view with its name, group, owner and type, and compares views by name, owner
 * name, group and owner type.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class ViewModel: IEquatable<ViewModel>
    {
        public string Name { get; set; }
        public string Group { get; set; }
        public string OwnerName { get; set; }
        public ViewTypeModel ViewType { get; set; }
        public ViewOwnerModel OwnerType { get; set; }
        public DateTime? LastEdited { get; set; }

        /// <summary>
        /// ViewType and LastEdited play no part in equality, so an edited copy of a view still
        /// equals the original.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is ViewModel))
                return false;
            ViewModel i = obj as ViewModel;
            return Name == i.Name && OwnerName == i.OwnerName && Group == i.Group && OwnerType == i.OwnerType;
        }

        public bool Equals(ViewModel item) => Name == item.Name && OwnerName == item.OwnerName && Group == item.Group && OwnerType == item.OwnerType;

        /// <summary>
        /// Equal views get equal hashes because the same four fields feed both methods; unchecked
        /// lets the constant product wrap rather than count as an overflow.
        /// </summary>
        public override int GetHashCode()
        {
            // Like Equals, the hash uses Name, OwnerName, Group and OwnerType; Group is mixed in twice.
            var hashCode = (((unchecked(-1874693559 * -1521134295) + EqualityComparer<string>.Default.GetHashCode(Name)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Group)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(OwnerName)) * -1521134295 + OwnerType.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Group);
            return hashCode;
        }

        /// <summary>
        /// Display and debugging show only the view name.
        /// </summary>
        public override string ToString() => Name;
    }
}
