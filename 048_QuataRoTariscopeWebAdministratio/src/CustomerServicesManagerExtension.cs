/*
 * Translates service period values between the data layer's enum and the model's enum in both
 * directions, and loads a customer service's fee history from the database into model items. Each
 * period value maps to the member of the same name. Any value outside the listed cases, including
 * Unknown itself, becomes Unknown.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class CustomerServicesManagerExtension
    {
        #region Services

        /// <summary>
        /// Manual, Hourly, EveryDay, EveryWeek, EveryMonth, EveryYear, Application and Auto map one
        /// to one. Any other value falls to Unknown, so a period added to only one enum converts to
        /// Unknown.
        /// </summary>
        public static CustomerServicesPeriod ToCustomerServicesPeriod(this ServicePeriodEnum spe)
        {
            switch (spe)
            {
                case ServicePeriodEnum.Manual:
                    return CustomerServicesPeriod.Manual;
                case ServicePeriodEnum.Hourly:
                    return CustomerServicesPeriod.Hourly;
                case ServicePeriodEnum.EveryDay:
                    return CustomerServicesPeriod.EveryDay;
                case ServicePeriodEnum.EveryWeek:
                    return CustomerServicesPeriod.EveryWeek;
                case ServicePeriodEnum.EveryMonth:
                    return CustomerServicesPeriod.EveryMonth;
                case ServicePeriodEnum.EveryYear:
                    return CustomerServicesPeriod.EveryYear;
                case ServicePeriodEnum.Application:
                    return CustomerServicesPeriod.Application;
                case ServicePeriodEnum.Auto:
                    return CustomerServicesPeriod.Auto;
                default:
                    return CustomerServicesPeriod.Unknown;
            }
        }

        /// <summary>
        /// Mirrors ToCustomerServicesPeriod, so converting there and back keeps each of the eight
        /// listed values.
        /// </summary>
        public static ServicePeriodEnum ToServicePeriodEnum(this CustomerServicesPeriod csp)
        {
            switch (csp)
            {
                case CustomerServicesPeriod.Manual:
                    return ServicePeriodEnum.Manual;
                case CustomerServicesPeriod.Hourly:
                    return ServicePeriodEnum.Hourly;
                case CustomerServicesPeriod.EveryDay:
                    return ServicePeriodEnum.EveryDay;
                case CustomerServicesPeriod.EveryWeek:
                    return ServicePeriodEnum.EveryWeek;
                case CustomerServicesPeriod.EveryMonth:
                    return ServicePeriodEnum.EveryMonth;
                case CustomerServicesPeriod.EveryYear:
                    return ServicePeriodEnum.EveryYear;
                case CustomerServicesPeriod.Application:
                    return ServicePeriodEnum.Application;
                case CustomerServicesPeriod.Auto:
                    return ServicePeriodEnum.Auto;
                default:
                    return ServicePeriodEnum.Unknown;
            }
        }

        /// <summary>
        /// Opens a connection from TariscopeSettings for this call. Every history row for the
        /// service's ID is copied into a new model item, in the order the data layer yields them.
        /// </summary>
        public static List<CustomerServiceHistoryItemModel> GetHistory(this CustomerServiceModel csm)
        {
            List<CustomerServiceHistoryItemModel> result = new List<CustomerServiceHistoryItemModel>();

            using (SqlConnection tariscopeConnection = TariscopeSettings.Connection.GetConnection())
            {
                // The rows are read inside the using block, so all of them are copied before the
                // connection is disposed.
                foreach (var item in DAL.Services.Instance(tariscopeConnection).GetHistory(csm.ID))
                {
                    result.Add(new CustomerServiceHistoryItemModel
                    {
                        ID = item.ID,
                        ServiceID = item.ServiceID,
                        FromDate = item.FromDate,
                        FeeAmount = item.FeeAmount
                    });
                }
            }

            return result;
        }

        #endregion
    }
}
