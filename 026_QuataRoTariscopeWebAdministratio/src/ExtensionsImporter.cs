/*
 * Copies PBX extensions into the abonent database, creating abonents or updating those matched by
 * extension number within the PBX's node. The PBX connection comes either from
 * TCXConnectionFactory or from the caller, and it is disposed with the importer. The methods that
 * take a SqlConnection rely on NodeID and DepartmentID, which stay 0 until SetIDs runs.
 * AddOrUpdateAbonents calls SetIDs itself; other callers must call it first. Overloads without a
 * SqlConnection open their own and delegate to the ones that take one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    public class ExtensionsImporter : IDisposable
    {
        private readonly int DeviceID;
        /// <summary>
        /// Null when the factory returned no connection; IsConnected reports this, and
        /// AddOrUpdateAbonents will not run without it.
        /// </summary>
        private readonly TCXConnection? connection;

        private int DepartmentID;
        private int NodeID;

        public bool IsConnected => connection != null;

        public ExtensionsImporter(int DeviceID)
        {
            this.DeviceID = DeviceID;
            this.connection = TCXConnectionFactory.GetConnection(this.DeviceID);
        }

        public ExtensionsImporter(int DeviceID, TCXConnection? connection)
        {
            this.DeviceID = DeviceID;
            this.connection = connection;
        }

        /// <summary>
        /// Sets the NodeID and DepartmentID properties
        /// </summary>
        public void SetIDs()
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();
            // Opens its own database connection and sets the IDs through the overload below.
            SetIDs(cn);
        }

        /// <summary>
        /// Sets the NodeID and DepartmentID properties
        /// </summary>
        public void SetIDs(SqlConnection cn)
        {
            // The node comes from the PBX record, and the department is the first one loaded for
            // that node. The node must therefore have at least one department, or indexing [0]
            // throws.
            NodeID = PBXs.Instance(cn).Details(DeviceID).NodeID;
            DepartmentID = Departments.Instance(cn).Load(Nodes.Instance(cn).Details(NodeID).ID, true)[0].ID;
        }

        /// <summary>
        /// Adds or updates abonent from 3CX
        /// </summary>
        /// <returns>An AddOrUpdateAbonentsResultModel instance that contains information about added and updated extensions</returns>
        public AddOrUpdateAbonentsResultModel AddOrUpdateAbonents()
        {
            // Returns a failed result without touching the database when no PBX connection exists.
            if (!IsConnected)
            {
                return new AddOrUpdateAbonentsResultModel()
                {
                    IsSuccess = false
                };
            }

            ExtensionListModel extensions = connection!.GetExtensions();
            int added = 0;
            int updated = 0;

            using (SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
            {
                Abonents abonents = Abonents.Instance(cn);
                SetIDs(cn);

                foreach (ExtensionModel ext in extensions.list)
                {
                    // Matches by extension Number, as do AddOrUpdateAbonent and the Try methods.
                    int abonentID = abonents.IDForDN(NodeID, ext.Number);

                    if (abonentID > 0)
                    {
                        updated = UpdateAbonent(abonentID, cn, ext) ? updated + 1 : updated;
                    }
                    else
                    {
                        added = AddAbonent(cn, ext) ? added + 1 : added;
                    }
                }
            }

            // Loaded counts every extension fetched, while Added and Updated count only operations
            // that reported success.
            return new AddOrUpdateAbonentsResultModel()
            {
                IsSuccess = true,
                Added = added,
                Updated = updated,
                Loaded = extensions.list.Count
            };
        }

        /// <summary>
        /// Adds or updates an abonent by extension number
        /// </summary>
        public bool AddOrUpdateAbonent(ExtensionModel extension)
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();

            // The node comes straight from the PBX record here. AddAbonent still uses
            // DepartmentID, so SetIDs must already have run for a new abonent to get a department.
            PBX device = PBXs.Instance(cn).Details(DeviceID);
            int abonentID = Abonents.Instance(cn).IDForDN(device.NodeID, extension.Number);

            if (abonentID > 0)
            {
                return UpdateAbonent(abonentID, cn, extension);
            }

            return AddAbonent(cn, extension);
        }

        /// <summary>
        /// Adds an abonent
        /// </summary>
        /// <returns>true on success otherwise, false</returns>
        public bool AddAbonent(ExtensionModel extension)
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();

            return AddAbonent(cn, extension);
        }

        /// <summary>
        /// Adds an abonent
        /// </summary>
        /// <returns>true on success otherwise, false</returns>
        public bool AddAbonent(SqlConnection cn, ExtensionModel extension)
        {
            // The abonent row is created first, and UpdateAbonent writes the name fields before
            // newID is checked. The extension number is then linked as a DN, and the result is
            // true only if both IDs are positive.
            int newID = Abonents.Instance(cn).Add(DepartmentID, $"{extension.FirstName} {extension.LastName}");
            UpdateAbonent(newID, cn, extension);

            if (newID > 0)
            {
                if (DNs.Instance(cn).Add(DeviceID, newID, extension.Number) > 0)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Updates an abonent
        /// </summary>
        public bool UpdateAbonent(int AbonentID, ExtensionModel extension)
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();

            return UpdateAbonent(AbonentID, cn, extension);
        }

        /// <summary>
        /// Updates an abonent
        /// </summary>
        public bool UpdateAbonent(int AbonentID, SqlConnection cn, ExtensionModel extension)
        {
            // The full name joins first and last name with a space, so a missing first name gives
            // " Smith", while the separate fields turn null into an empty string. The result is
            // true whenever SaveChanges returns without throwing.
            Dictionary<string, object> changes = new Dictionary<string, object>()
                {
                    { "fullname", $"{extension.FirstName} {extension.LastName}" },
                    { "email", extension.Email ?? "" },
                    { "firstname", extension.FirstName ?? "" },
                    { "lastname", extension.LastName ?? "" }
                };

            Abonents.Instance(cn).SaveChanges(AbonentID, changes);

            return true;
        }

        /// <summary>
        /// Updates an abonent if the extension number is found in the Tariscope database
        /// </summary>
        public bool TryUpdateAbonent(SqlConnection cn, ExtensionModel? extension)
        {
            // An extension with no number is skipped and reported as not updated.
            if (extension!.Number == null)
            {
                return false;
            }

            int id = Abonents.Instance(cn).IDForDN(NodeID, extension!.Number);

            return id > 0 && UpdateAbonent(id, cn, extension);
        }

        /// <summary>
        /// Adds an abonent if the extension number is not found in the Tariscope database
        /// </summary>
        public bool TryAddAbonent(SqlConnection cn, ExtensionModel extension)
        {
            // An extension with no number is skipped. A number that already has an abonent also
            // returns false, without adding anything.
            if (extension!.Number == null)
            {
                return false;
            }

            int id = Abonents.Instance(cn).IDForDN(NodeID, extension!.Number);

            return id <= 0 && AddAbonent(cn, extension);
        }

        public void Dispose()
        {
            connection?.Dispose();
        }
    }
}
