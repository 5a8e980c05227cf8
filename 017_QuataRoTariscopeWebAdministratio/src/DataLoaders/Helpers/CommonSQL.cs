using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders.Helpers
{
    /// <summary>
    /// Клас для завантаження загальних даних. 
    /// </summary>
    public static class CommonSQL
    {
        /// <summary>
        /// Завантаження абонентів які були активні з вказаної дати.
        /// </summary>
        /// <param name="BeginDate">З вказається дата</param>
        /// <param name="ConnectionString">Строка з'єднання до запиту</param>
        /// <returns></returns>
        public static List<int> GetAbonentsIDs(DateTime BeginDate, string ConnectionString)
        {
            // The connection is disposed when the using block ends, after the DAL call has
            // finished with it.
            using (var cn = MSSQL.GetConnection(ConnectionString))
            {
                // PredictionPayments logs and swallows its own errors, so a failed query returns
                // an empty list instead of throwing.
                return PredictionPayments.Instance(cn).GetAbonentsIDs(BeginDate);
            }
        }
        /// <summary>
        /// Завантаження інформації по послугах абонента з вказаної дати
        /// </summary>
        /// <param name="AbonentID">Ідентифікатор абонента</param>
        /// <param name="Begin">З вказається дата</param>
        /// <param name="ConnectionString">Строка до БД</param>
        /// <returns></returns>
        public static List<ServicesResponse> GetServices(int AbonentID, DateTime Begin, string ConnectionString)
        {
            List<ServicesResponse> services = new List<ServicesResponse>();
            // Errors are logged and an empty or partial list is returned, so callers cannot tell a
            // failure apart from an abonent with no services.
            try
            {
                using (var cn = MSSQL.GetConnection(ConnectionString))
                {
                    using (var cmd = MSSQL.NewCommand(cn, "ab_mc_abonents_getservices", true))
                    {
                        cmd.Parameters["@id"].Value = AbonentID;
                        cmd.Parameters["@begin"].Value = Begin;
                        using (var Reader = cmd.ExecuteReader())
                            while (Reader.Read())
                            {
                                services.Add(new ServicesResponse(Reader));
                            }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return services;
        }
        /// <summary>
        /// Завантаження неперіодичних послуг абонента за вказаний період
        /// </summary>
        /// <param name="AbonentID">Ідентифікатор абонента</param>
        /// <param name="Begin">З вказається дата</param>
        /// <param name="End">По вказається дата</param>
        /// <param name="ConnectionString">Строка до БД</param>
        /// <returns></returns>
        public static SingleServiceResponse GetNonPeriodicServices(int AbonentID, DateTime Begin, DateTime End, string ConnectionString)
        {
            SingleServiceResponse service = null;
            try
            {
                using (var cn = MSSQL.GetConnection(ConnectionString))
                {
                    using (var cmd = MSSQL.NewCommand(cn, "ab_mc_abonents_getnonperiodicservices", true))
                    {
                        cmd.Parameters["@id"].Value = AbonentID;
                        cmd.Parameters["@begin"].Value = Begin;
                        cmd.Parameters["@end"].Value = End;
                        using (var Reader = cmd.ExecuteReader())
                            if (Reader.Read())
                            {
                                service = new SingleServiceResponse(Reader);
                            }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return service;
        }
        /// <summary>
        /// Завантаження місячної плати абонента з його послуг
        /// </summary>
        /// <param name="AbonentID">Ідентифікатор абонента</param>
        /// <param name="Begin">Вказується дата</param>
        /// <param name="ConnectionString">Строка з'єднання до БД</param>
        /// <returns></returns>
        public static MonthChargeResponse GetMonthCharge(int AbonentID, DateTime Begin, string ConnectionString)
        {
            MonthChargeResponse monthcharge = null;
            try
            {
                using (var cn = MSSQL.GetConnection(ConnectionString))
                {
                    // This takes the monthly charge from the account summary procedure; extra rows
                    // beyond the first are ignored.
                    using (var cmd = MSSQL.NewCommand(cn, "ab_accounts_getsummary", true))
                    {
                        cmd.Parameters["@abonentid"].Value = AbonentID;
                        cmd.Parameters["@fromdate"].Value = Begin;
                        using (var Reader = cmd.ExecuteReader())
                            if (Reader.Read())
                            {
                                monthcharge = new MonthChargeResponse(Reader);
                            }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return monthcharge;
        }
    }
}
