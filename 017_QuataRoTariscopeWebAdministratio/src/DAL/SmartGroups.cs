using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DAL
{
    /// <summary>
    /// Інтерфейс для роботи з групами абонетів та кластеризованими абонентами по платежам.
    /// </summary>
    public class SmartGroups : IDisposable
    {
        /// <summary>
        /// When an instance is built from a string, this class opens and holds the connection
        /// until it is disposed.
        /// </summary>
        private readonly SqlConnection cn;
        private readonly bool ownsConnection;
        /// <summary>
        /// Конструктор для створення нового класу SmartGroup з вказаним з'єднанням.
        /// </summary>
        public static SmartGroups Instance(SqlConnection cn)
        {
            return new SmartGroups(cn);
        }
        /// <summary>
        /// Конструктор для створення нового класу SmartGroup з вказаним з'єднанням по строці.
        /// </summary>
        public static SmartGroups Instance(string cn)
        {
            return new SmartGroups(cn);
        }
        private SmartGroups() { }
        private SmartGroups(SqlConnection cn)
        {
            this.cn = cn;
        }
        private SmartGroups(string cn)
        {
            // Opening this connection is left to MSSQL.GetConnection, and Dispose closes it.
            this.cn = MSSQL.GetConnection(cn);
            ownsConnection = true;
        }
        /// <summary>
        /// Closes the connection opened from a string; a connection passed in stays with its owner.
        /// </summary>
        public void Dispose()
        {
            if (ownsConnection)
            {
                cn.Dispose();
            }
        }

        /// <summary>
        /// Завантаження усіх груп
        /// </summary>
        /// <returns></returns>
        public List<SmartGroup> Load()
        {
            var groups = new List<SmartGroup>();
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiload", true))
                using (var rs = cmd.ExecuteReader())
                    while (rs.Read())
                    {
                        groups.Add(new SmartGroup(rs));
                    }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return groups;
        }
        /// <summary>
        /// Завантаження усіх абонентів по ідентифікатору групи
        /// </summary>
        /// <param name="GroupId"></param>
        /// <returns></returns>
        public List<GroupedAbonent> LoadAbonents(int GroupId)
        {
            var abonents = new List<GroupedAbonent>();
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_ailoadabonents", true))
                {
                    cmd.Parameters["@id"].Value = GroupId;
                    using (var rs = cmd.ExecuteReader())
                        while (rs.Read())
                        {
                            abonents.Add(new GroupedAbonent(rs));
                        }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return abonents;
        }
        /// <summary>
        /// Завантаження групи по ідентифікатору групи
        /// </summary>
        /// <param name="GroupId"></param>
        /// <returns></returns>
        public SmartGroup Details(int GroupId)
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aidetail", true))
                {
                    cmd.Parameters["@id"].Value = GroupId;
                    using (var rs = cmd.ExecuteReader())
                        if (rs.Read())
                        {
                            return new SmartGroup(rs);
                        }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            // Both a missing group and a logged failure return an empty SmartGroup whose ID is 0.
            return new SmartGroup();
        }
        /// <summary>
        /// Збереження групи в БД
        /// </summary>
        /// <param name="group">Група до збереження в БД. Наявність Primary Key вважається за оновлення, відсутність за додавання.</param>
        /// <returns>Ідентифікатор групи в БД</returns>
        public int Save(SmartGroup group)
        {
            try
            {
                // A positive ID means an update; zero or a negative value adds a new group.
                if (group.ID > 0)
                {
                    using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aigroupsave", true))
                    {
                        cmd.Parameters["@id"].Value = group.ID;
                        cmd.Parameters["@name"].Value = group.Name;
                        cmd.Parameters["@avg"].Value = group.Charges;
                        cmd.Parameters["@index"].Value = group.GroupIndex;
                        cmd.ExecuteNonQuery();
                        // As in the add path, the id is read back from parameter 0 after the
                        // procedure runs.
                        group.ID = (int)cmd.Parameters[0].Value;
                    }
                }
                else
                {
                    using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aigroupadd", true))
                    {
                        cmd.Parameters["@name"].Value = group.Name;
                        cmd.Parameters["@avg"].Value = group.Charges;
                        cmd.Parameters["@index"].Value = group.GroupIndex;
                        cmd.ExecuteNonQuery();
                        group.ID = (int)cmd.Parameters[0].Value;
                    }
                }
            }
            catch(Exception e)
            {
                Logger.Exception(e);
            }
            return group.ID;
        }
        /// <summary>
        /// Додавання абонента до групи
        /// </summary>
        /// <param name="GroupID"></param>
        /// <param name="AbonentID"></param>
        /// <returns></returns>
        public bool AddAbonentToGroup(int GroupID, int AbonentID)
        {
            bool success = false;
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aigroupaddabonent", true))
                {
                    cmd.Parameters["@id"].Value = GroupID;
                    cmd.Parameters["@abonent"].Value = AbonentID;
                    cmd.ExecuteNonQuery();
                    // The add counts as successful only when parameter 0 comes back positive; an
                    // exception also gives false.
                    success = (int)cmd.Parameters[0].Value > 0;
                }

            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return success;
        }
        /// <summary>
        /// Очищення груп та абонетів
        /// </summary>
        public void ClearGroups()
        {
            try
            {
                // Per the summary, this clears both groups and their abonents, while
                // ClearGroupedAbonents clears only the memberships.
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiclear", false))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }
        /// <summary>
        /// Чищення абонентів від груп
        /// </summary>
        public void ClearGroupedAbonents()
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiclearabonents", false))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch(Exception e)
            {
                Logger.Exception(e);
            }
        }
    }
    /// <summary>
    /// Бізнес модель для групи
    /// </summary>
    public class SmartGroup
    {
        /// <summary>
        /// Ідентифікатор запису
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// Назва групи
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Числове значення платежу в групі
        /// </summary>
        public decimal Charges { get; set; }
        /// <summary>
        /// порядковий номер групи
        /// </summary>
        public int GroupIndex { get; set; }

        /// <summary>
        /// Конструктор для нового класу зі стандартними значеннями.
        /// </summary>
        public SmartGroup() { }
        /// <summary>
        /// Конструктор для нового класу з перевіркою кожного поля прийнятого з SqlDataReader
        /// </summary>
        /// <param name="rs"></param>
        public SmartGroup(SqlDataReader rs)
        {
            this.ID = (int)rs["ID"];
            this.Name = (string)rs["Name"];
            this.Charges = (decimal)rs["Charges"];
            this.GroupIndex = (int)rs["GroupIndex"];
        }
    }
    /// <summary>
    /// Частковий абонент для відображення їх на карті.
    /// </summary>
    public class GroupedAbonent
    {
        /// <summary>
        /// Ідентифікатор запису.
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// Повне ім'я абонента
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Попередня загальна сума платежів
        /// </summary>
        public decimal PrevCharge { get; set; }
        /// <summary>
        /// Конструктор зі стандартними значеннями.
        /// </summary>
        public GroupedAbonent() { }
        /// <summary>
        /// Конструктор з перевіркою полів.
        /// </summary>
        /// <param name="rs"></param>
        public GroupedAbonent(SqlDataReader rs)
        {
            this.ID = (int)rs["ID"];
            // PrevCharge is not read from the row, so it stays 0.
            this.Name = (string)rs["Name"];
        }
    }
}
