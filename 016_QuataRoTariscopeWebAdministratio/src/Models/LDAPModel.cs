/*
 * Bundles a synchronization profile, login credentials and a profile name for the LDAP pages. A
 * new model gets either an empty profile with the standard attribute mapping, or a named profile
 * loaded from disk whose mapping may gain extra attributes. The standard mapping ties each
 * database field to directory attribute names and always ends with the AdditionalADAttributes
 * entries read through ADManager, so building a model queries the database.
 */
using System.Collections.Generic;

using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.LDAP.Managers;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    public class LDAPModel
    {
        public SyncronizeConfiguration profile { get; set; }
        public LDAPLoginCredentialsModel LoginCredentials { get; set; }
        public bool ForImport { get; set; }
        public bool SaveProfile { get; set; }
        public string ProfileName { get; set; }

        /// <summary>
        /// Starts from the profile returned for an empty name and replaces its mapping with the
        /// standard one.
        /// </summary>
        public LDAPModel()
        {
            LoginCredentials = new LDAPLoginCredentialsModel();
            profile = SyncronizeConfiguration.GetProfile(string.Empty);
            profile.Mapping = GetStandardMapping();
        }

        public LDAPModel(string ProfileName)
        {
            LoginCredentials = new LDAPLoginCredentialsModel();
            profile = SyncronizeConfiguration.GetProfile(ProfileName);
            // An empty name behaves like the parameterless constructor; otherwise the saved
            // mapping is kept as loaded.
            if (ProfileName == "")
            {
                profile.Mapping = GetStandardMapping();
            } else
            {
                // The standard list holds 26 fixed items plus the additional attributes; with 2
                // extras it has 28, so a profile saved with 26 differs and gets both extras
                // appended, without checking what it already holds.
                if (profile.Mapping.Count != GetStandardMapping().Count)
                {
                    var manager = new ADManager();
                    var attr = manager.GetAdditionalAttributes();
                    if (attr.Count > 0)
                        foreach (var a in attr)
                        {
                            profile.Mapping.Add(new MappingItem(SyncDatabaseField.Other, a));
                        }
                }
            }            
        }

        /// <summary>
        /// Some entries list several comma-separated attribute names or a wildcard such as
        /// "*Phone"; AuxiliaryId is mapped to two attributes.
        /// </summary>
        static List<MappingItem> GetStandardMapping()
        {
            var result = new List<MappingItem>()
            {
                new MappingItem(SyncDatabaseField.DepartmentToken, "container,organizationalUnit"),
                new MappingItem(SyncDatabaseField.DepartmentName, "ou"),
                new MappingItem(SyncDatabaseField.AbonentName, "cn"),
                new MappingItem(SyncDatabaseField.ZipCode, "postalCode"),
                new MappingItem(SyncDatabaseField.City, "l"),
                new MappingItem(SyncDatabaseField.Street, "streetAddress"),
                new MappingItem(SyncDatabaseField.Flat, "physicalDeliveryOfficeName"),
                new MappingItem(SyncDatabaseField.Email, "mail"),
                new MappingItem(SyncDatabaseField.CreateDate, "whenCreated"),
                new MappingItem(SyncDatabaseField.DisconnectDate, "accountExpires"),
                new MappingItem(SyncDatabaseField.IPAddress, "networkAddress,msRADIUSFramedIPAddress"),
                new MappingItem(SyncDatabaseField.Description, "description"),
                new MappingItem(SyncDatabaseField.Info, "info"),
                new MappingItem(SyncDatabaseField.ManagedBy, "managedBy"),
                new MappingItem(SyncDatabaseField.employeeNumber, "employeeNumber"),
                new MappingItem(SyncDatabaseField.AuxiliaryId, "extensionAttribute1"),
                new MappingItem(SyncDatabaseField.AuxiliaryId, "extensionAttribute2"),
                new MappingItem(SyncDatabaseField.TelephoneNumber, "telephoneNumber"),
                new MappingItem(SyncDatabaseField.MobileNumber, "mobile"),
                new MappingItem(SyncDatabaseField.HomeNumber, "homePhone"),
                new MappingItem(SyncDatabaseField.IPNumber, "ipPhone"),
                new MappingItem(SyncDatabaseField.OtherNumber, "*Phone,mobile,telephoneNumber"),
                new MappingItem(SyncDatabaseField.Other, "givenName"),
                new MappingItem(SyncDatabaseField.Other, "sn"),
                new MappingItem(SyncDatabaseField.Other, "department"),
                new MappingItem(SyncDatabaseField.Other, "Name"),
            };

            // Extra attribute names from the Settings table are appended as Other, so the list
            // grows with that setting.
            var manager = new ADManager();
            var attr = manager.GetAdditionalAttributes();
            if (attr.Count > 0)
                foreach (var a in attr)
                {
                    result.Add(new MappingItem(SyncDatabaseField.Other, a));
                }
            return result;
        }
    }
}
