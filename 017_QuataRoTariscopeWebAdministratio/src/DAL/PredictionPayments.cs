using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DAL
{
    /// <summary>
    /// Клас доступу до даних прогнозованих платежів та аномальних відхилень.
    /// </summary>
    public class PredictionPayments
    {
        //З'єднання до БД, що передається при зверненні.
        private readonly SqlConnection cn;
        /// <summary>
        ///З'єднання до БД. На рівні створення нового об'єкту класу PredictionPayments.
        /// </summary>
        public static PredictionPayments Instance(SqlConnection cn)
        {
            // Every call creates a new wrapper around the caller's connection. The caller owns
            // that connection and must dispose it.
            return new PredictionPayments(cn);
        }
        private PredictionPayments() { }
        private PredictionPayments(SqlConnection cb)
        {
            cn = cb;
        }
        #region Helpers
        /// <summary>
        /// Завантаження усіх ідентифікаторів абонентів, що мають дату початку послуг не більшу за задану та не мають дату кінцю, або ж дата кінцю більша за задану.
        /// </summary>
        /// <param name="BeginDate">Дата для порівняння з датою початку послуги абонента.</param>
        /// <returns></returns>
        public List<int> GetAbonentsIDs(DateTime BeginDate)
        {
            var list = new List<int>();
            try
            {
                // The returned list is empty when the query fails, because the exception is logged
                // and not rethrown.
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_abonents_getactive", true))
                {
                    cmd.Parameters["@dt"].Value = BeginDate;
                    using (var rs = cmd.ExecuteReader())
                        while (rs.Read())
                        {
                            list.Add(rs.GetInt32(0));
                        }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return list;
        }
        #endregion

        #region AIAbnormalAbonents
        /// <summary>
        /// Додавання нового аномально великого відхилення
        /// </summary>
        /// <param name="abonent">Абонент з полями abonentId, predictedpayment, realpayment, deviation та groupId.</param>
        /// <returns></returns>
        public int AddAbnormal(AbnormalAbonent abonent)
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiabnormaladd", true))
                {
                    cmd.Parameters["@id"].Value = abonent.AbonentId;
                    cmd.Parameters["@predicted"].Value = abonent.PredictedPayment;
                    cmd.Parameters["@real"].Value = abonent.RealPayment;
                    cmd.Parameters["@deviation"].Value = abonent.Deviation;
                    cmd.Parameters["@groupid"].Value = abonent.GroupId;
                    cmd.ExecuteNonQuery();
                    // The new record id is read from parameter 0, so the procedure's first
                    // parameter must be its output or return value.
                    abonent.ID = (int)cmd.Parameters[0].Value;
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            // If the call fails, the id already on the object is returned unchanged, usually 0 for
            // a new record.
            return abonent.ID;
        }
        /// <summary>
        /// Видаляє вибраний запис про аномальне значення
        /// </summary>
        /// <param name="Id">Ідентифікатор запису в таблиці AIAbnormalAbonents</param>
        public void RemoveAbnormal(int Id)
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiclear_selectedabnormal", true))
                {
                    cmd.Parameters["@id"].Value = Id;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }
        /// <summary>
        /// Очищення аномальних значень з минулими датами
        /// </summary>
        public void RemoveAllAbnormal()
        {
            try
            {
                // The false flag here differs from most calls in this class, which pass true.
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiclear_allabnormal", false))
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
        /// Очищення всіх аномальних значень
        /// </summary>
        public void ClearAbnormals()
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_aiabnormalclear", false))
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
        /// Отримання всіх значень відхилень
        /// </summary>
        /// <returns></returns>
        public List<AbnormalAbonent> GetAbnormalAbonents()
        {
            var abonents = new List<AbnormalAbonent>();
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_abonents_getabnormal", true))
                using (var rs = cmd.ExecuteReader())
                    while (rs.Read())
                    {
                        abonents.Add(new AbnormalAbonent(rs));
                    }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return abonents;
        }
        #endregion

        #region KMeans
        /// <summary>
        /// Отримання кількості кластерів для моделі
        /// </summary>
        /// <returns></returns>
        public int GetClusters()
        {
            int Clusters = 0;
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_getproperty", true))
                {
                    // The cluster count is read from the AIGROUPINDEX property through the @value
                    // output parameter; "-1" is just the value sent in.
                    cmd.Parameters["@key"].Value = "AIGROUPINDEX";
                    cmd.Parameters["@value"].Value = "-1";
                    cmd.ExecuteNonQuery();
                    // A value that does not parse leaves val as 0, so 0 covers both "not set" and
                    // "failed".
                    int.TryParse(cmd.Parameters["@value"].Value.ToString(), out int val);
                    Clusters = val;
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return Clusters;
        }
        #endregion

        #region Dates
        /// <summary>
        /// Дата відхилення з AIAbnormalAbonents
        /// </summary>
        /// <returns></returns>
        public DateTime? GetReportDate()
        {
            try
            {
                // Without an ORDER BY, the top 1 row the database picks is not fixed. The method
                // returns null when the table is empty.
                using (var cmd = MSSQL.NewQuery(cn, "select top 1 RecDate from AIAbnormalAbonents", 30))
                {
                    using (var rs = cmd.ExecuteReader())
                        if (rs.HasRows)
                            while (rs.Read())
                                return rs.GetDateTime(0);
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return null;
        }
        #endregion

        #region Depreciate
        /// <summary>
        /// Збереження прогнозованого платежу
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="AbonentId"></param>
        /// <param name="Charge"></param>
        public void SavePredictionPayment(DateTime dt, int AbonentId, float Charge)
        {
            try
            {
                using (var cmd = MSSQL.NewCommand(cn, "ab_mc_addpredictedcharge", true))
                {
                    cmd.Parameters["@abonentid"].Value = AbonentId;
                    cmd.Parameters["@dt"].Value = dt;
                    cmd.Parameters["@charge"].Value = Charge;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }
        #endregion
    }
    /// <summary>
    /// Ненормальний абонет, який зберігається у БД.
    /// </summary>
    public class AbnormalAbonent
    {
        /// <summary>
        /// Ідентифікатор запису.
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// Ідентифікатор абонента.
        /// </summary>
        public int AbonentId { get; set; }
        /// <summary>
        /// Ідентифікатор групи.
        /// </summary>
        public int? GroupId { get; set; }
        /// <summary>
        /// Дата запису у БД.
        /// </summary>
        public DateTime RecDate { get; set; }
        /// <summary>
        /// Прогнозована сума платежу.
        /// </summary>
        public decimal PredictedPayment { get; set; }
        /// <summary>
        /// Сума сплати.
        /// </summary>
        public decimal RealPayment { get; set; }
        /// <summary>
        /// Відхилення платежу.
        /// </summary>
        public decimal Deviation { get; set; }
        /// <summary>
        /// Повне ім'я абонента для зручного виводу.
        /// </summary>
        public string FullName { get; set; }
        /// <summary>
        /// Конструктор зі стандартними значеннями.
        /// </summary>
        public AbnormalAbonent() { }
        /// <summary>
        /// Конструктор з перевіркою полів.
        /// </summary>
        /// <param name="rs"></param>
        public AbnormalAbonent(SqlDataReader rs)
        {
            this.ID = (int)rs["ID"];
            this.AbonentId = (int)rs["AbonentId"];
            this.RecDate = (DateTime)rs["RecDate"];
            this.PredictedPayment = (decimal)rs["PredictedPayment"];
            this.RealPayment = (decimal)rs["RealPayment"];
            this.Deviation = (decimal)rs["Deviation"];
            this.FullName = (string)rs["FullName"];
            try
            {
                // GroupId may be missing or hold DBNull, and casting DBNull to int? throws. Any
                // such failure is swallowed and GroupId stays null.
                this.GroupId = (int?)rs["GroupId"];
            }
            catch { }
        }
        /// <summary>
        /// Згенерований рядок по полям FullName та Deviation
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Deviation is shown rounded to two decimal places followed by a percent sign.
            return string.Format("{0} - {1}% ", FullName, Math.Round(Deviation, 2));
        }
    }
}
