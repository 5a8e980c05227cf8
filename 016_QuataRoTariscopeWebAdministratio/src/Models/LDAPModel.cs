using System.Collections.Generic;

using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.LDAP.Managers;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    /// <summary>
    /// Form state for building, saving or running one sync profile.
    /// </summary>
    public class LDAPModel
    {
        public SyncronizeConfiguration profile { get; set; }
        public LDAPLoginCredentialsModel LoginCredentials { get; set; }
        public bool ForImport { get; set; }
        public bool SaveProfile { get; set; }
        public string ProfileName { get; set; }

        public LDAPModel()
        {
            LoginCredentials = new LDAPLoginCredentialsModel();
            // An empty name still loads a profile object, after which the default attribute
            // mapping replaces its mapping.
            profile = SyncronizeConfiguration.GetProfile(string.Empty);
            profile.Mapping = GetStandardMapping();
        }

        public LDAPModel(string ProfileNAme)
        {
            LoginCredentials = new LDAPLoginCredentialsModel();
            profile = SyncronizeConfiguration.GetProfile(ProfileNAme);
            if (ProfileNAme == "")
            {
                profile.Mapping = GetStandardMapping();
            } else
            {
                // A count that differs from the default list is taken to mean the stored profile
                // lacks the extra attributes, so they are appended. Running this twice on one
                // profile adds them twice.
                if (profile.Mapping.Count != GetStandardMapping().Count)
                {
                    // Opens its own database connection; a failed read yields no extra attributes
                    // rather than an exception.
                    var manager = new ADManager();
                    var attr = manager.GetAdditionalAttributes();
                    if (attr.Count > 0)
                        foreach (var a in attr)
                        {
                            profile.Mapping.Add(new MappingItem(SyncDatabaseField.AdditionalInfo, a));
                        }
                }
            }            
        }

        /// <summary>
        /// Default mapping of directory attributes to database fields, followed by the extra
        /// attributes listed in the Settings table. Several directory attributes in one item are
        /// comma-separated, and one field may appear in several items.
        /// </summary>
        static List<MappingItem> GetStandardMapping()
        {
            var result = new List<MappingItem>()
            {
                new MappingItem(SyncDatabaseField.Department, "container,organizationalUnit"),
                new MappingItem(SyncDatabaseField.DepartmentName, "ou"),
                new MappingItem(SyncDatabaseField.Name, "cn"),
                new MappingItem(SyncDatabaseField.PostalCode, "postalCode"),
                new MappingItem(SyncDatabaseField.City, "l"),
                new MappingItem(SyncDatabaseField.Address, "streetAddress"),
                new MappingItem(SyncDatabaseField.Office, "physicalDeliveryOfficeName"),
                new MappingItem(SyncDatabaseField.Email, "mail"),
                new MappingItem(SyncDatabaseField.CreationDate, "whenCreated"),
                new MappingItem(SyncDatabaseField.ExpirationDate, "accountExpires"),
                new MappingItem(SyncDatabaseField.IPAddress, "networkAddress,msRADIUSFramedIPAddress"),
                new MappingItem(SyncDatabaseField.Description, "description"),
                new MappingItem(SyncDatabaseField.Info, "info"),
                new MappingItem(SyncDatabaseField.Manager, "managedBy"),
                new MappingItem(SyncDatabaseField.EmployeeNumber, "employeeNumber"),
                new MappingItem(SyncDatabaseField.CustomField1, "extensionAttribute1"),
                new MappingItem(SyncDatabaseField.CustomField2, "extensionAttribute2"),
                new MappingItem(SyncDatabaseField.Phone, "telephoneNumber"),
                new MappingItem(SyncDatabaseField.MobilePhone, "mobile"),
                new MappingItem(SyncDatabaseField.HomePhone, "homePhone"),
                new MappingItem(SyncDatabaseField.IPPhone, "ipPhone"),
                new MappingItem(SyncDatabaseField.AllPhones, "*Phone,mobile,telephoneNumber"),
                new MappingItem(SyncDatabaseField.AdditionalInfo, "givenName"),
                new MappingItem(SyncDatabaseField.AdditionalInfo, "sn"),
                new MappingItem(SyncDatabaseField.AdditionalInfo, "department"),
                new MappingItem(SyncDatabaseField.AdditionalInfo, "Name"),
            };

            // The extra attributes come last, so the count compared in the constructor includes
            // them.
            var manager = new ADManager();
            var attr = manager.GetAdditionalAttributes();
            if (attr.Count > 0)
                foreach (var a in attr)
                {
                    result.Add(new MappingItem(SyncDatabaseField.AdditionalInfo, a));
                }
            return result;
        }
    }
}
