/*
 * Reads and writes phone-book entries, which are extension and name pairs owned by an abonent id,
 * and resolves a call's A or B number to a phone-book name. Each method opens its own connection
 * from TariscopeSettings, runs one parameterised query or named command, and disposes both before
 * returning. GetNumberA and GetNumberB read the number from viCalls first and then call
 * GetExtensionName on a second connection. The class holds no state, so calls can come in any
 * order.
 */
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    public class PhoneBookManager
    {
        /// <summary>
        /// The row is deleted only when both the abonent id and the entry id match, so one
        /// abonent's id cannot remove another's entry; returns false when nothing matched.
        /// </summary>
        public bool DeleteNumber(int UserID, int ID)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var command = MSSQL.NewQuery(connection, "delete from PhoneBook where AbonentID=@userId and ID=@id");
                command.Parameters.AddWithValue("@userId", UserID);
                command.Parameters.AddWithValue("@id", ID);
                return command.ExecuteNonQuery() > 0;
            }
        }

        /// <summary>
        /// Matches substrings with LIKE '%pattern%', and a row qualifies when its name or its
        /// extension matches. A null pattern becomes an empty string, so NamePattern null gives
        /// '%%', which matches every non-null Name. Any % or _ in a pattern acts as a wildcard.
        /// </summary>
        public List<NumberNameModel> LoadNumbers(int UserID, string NamePattern, string ExtensionPattern)
        {
            var numbers = new List<NumberNameModel>();

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewQuery(connection, "SELECT * FROM PhoneBook WHERE AbonentID=@userId and (Name like '%' + @name + '%' or Extension like '%' + @extension + '%')"))
                {
                    command.Parameters.AddWithValue("@userId", UserID);
                    command.Parameters.AddWithValue("@name", (object)NamePattern ?? string.Empty);
                    command.Parameters.AddWithValue("@extension", (object)ExtensionPattern ?? string.Empty);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            numbers.Add(new NumberNameModel(reader));
                        }
                    }
                }
            }
            return numbers;
        }

        public int LoadNumbersCount(int AbonentID, string NamePattern, string ExtensionPattern)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Both patterns must match here; with both null, every entry of the abonent whose
                // Name and Extension are non-null is counted.
                using (var command = MSSQL.NewQuery(connection, "SELECT Count(*) FROM PhoneBook WHERE AbonentID=@abonentId and Name like '%' + @name + '%' and Extension like '%' + @extension + '%'"))
                {
                    command.Parameters.AddWithValue("@abonentId", AbonentID);
                    command.Parameters.AddWithValue("@name", (object)NamePattern ?? string.Empty);
                    command.Parameters.AddWithValue("@extension", (object)ExtensionPattern ?? string.Empty);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // COUNT(*) returns one row, so the first cell is returned; the final
                            // return 0 is reached only if no row is read.
                            return reader.GetInt32(0);
                        }
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Reads the call's NumberA. With several rows the last one wins, with none Extension stays
        /// null, and a database NULL makes GetString throw. A name equal to the extension means no
        /// entry was found, so extension 105 without an entry yields Name empty.
        /// </summary>
        public NumberNameModel GetNumberA(int CallID, int AbonentID)
        {
            NumberNameModel model = new NumberNameModel();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewQuery(connection, "SELECT NumberA FROM viCalls WHERE ID=@callId"))
                {
                    command.Parameters.AddWithValue("@callId", CallID);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            model.Extension = reader.GetString(0);
                        }
                    }
                }
            }
            var name = GetExtensionName(AbonentID, model.Extension);
            model.Name = name == model.Extension ? string.Empty : name;
            return model;
        }

        /// <summary>
        /// Same flow as GetNumberA but reads the NumberB column.
        /// </summary>
        public NumberNameModel GetNumberB(int CallID, int AbonentID)
        {
            NumberNameModel model = new NumberNameModel();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewQuery(connection, "SELECT NumberB FROM viCalls WHERE ID=@callId"))
                {
                    command.Parameters.AddWithValue("@callId", CallID);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            model.Extension = reader.GetString(0);
                        }
                    }
                }
            }
            var name = GetExtensionName(AbonentID, model.Extension);
            model.Name = name == model.Extension ? string.Empty : name;
            return model;
        }

        /// <summary>
        /// Returns null when no entry matches both the abonent id and the entry id.
        /// </summary>
        public NumberNameModel GetNumber(int UserID, int ID)
        {
            NumberNameModel model =null;
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewQuery(connection, "SELECT * FROM PhoneBook WHERE AbonentID=@userId and ID=@id"))
                {
                    command.Parameters.AddWithValue("@userId", UserID);
                    command.Parameters.AddWithValue("@id", ID);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            model = new NumberNameModel(reader);
                        }
                    }
                }
            }            
            return model;
        }

        /// <summary>
        /// Runs ab_mc_phonebook_addname with abonent, extension and name, and returns true when it
        /// reports at least one affected row.
        /// </summary>
        public bool SaveName(int AbonentID, string Extension, string Name)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewCommand(connection, "ab_mc_phonebook_addname"))
                {
                    command.Parameters["@abonentid"].Value = AbonentID;
                    command.Parameters["@extension"].Value = Extension;
                    command.Parameters["@name"].Value = Name;
                  
                    return command.ExecuteNonQuery()>0;
                }
            }
        }

        /// <summary>
        /// Same as the three-argument overload but runs ab_mc_phonebook_savename and also passes
        /// the entry id.
        /// </summary>
        public bool SaveName(int ID,int AbonentID, string Extension, string Name)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewCommand(connection, "ab_mc_phonebook_savename"))
                {
                    command.Parameters["@id"].Value = ID;
                    command.Parameters["@abonentid"].Value = AbonentID;
                    command.Parameters["@extension"].Value = Extension;
                    command.Parameters["@name"].Value = Name;

                    return command.ExecuteNonQuery() > 0;
                }
            }
        }

        private string GetExtensionName(int AbonentID,string Extension)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var command = MSSQL.NewCommand(connection, "ab_mc_phonebook_getname"))
                {
                    command.Parameters["@abonentid"].Value = AbonentID;
                    command.Parameters["@extension"].Value = Extension;
                    command.Parameters["@out"].Value = "";
                    command.ExecuteNonQuery();
                    return command.Parameters["@out"].Value?.ToString()?? Extension;
                }
            }
        }
    }
}
