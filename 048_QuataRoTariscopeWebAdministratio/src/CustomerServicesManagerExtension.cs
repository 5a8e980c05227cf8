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
        /// Maps the data-layer period to the model period one case at a time, so the two enums may
        /// differ in numbering. Any value without its own case becomes Unknown.
        /// </summary>
        public static CustomerServicesPeriod ToCustomerServicesPeriod(this ServicePeriodEnum spe)
        {
            switch (spe)
            {
                case ServicePeriodEnum.Once:
                    return CustomerServicesPeriod.Once;
                case ServicePeriodEnum.Hourly:
                    return CustomerServicesPeriod.Hourly;
                case ServicePeriodEnum.Daily:
                    return CustomerServicesPeriod.Daily;
                case ServicePeriodEnum.Weekly:
                    return CustomerServicesPeriod.Weekly;
                case ServicePeriodEnum.Monthly:
                    return CustomerServicesPeriod.Monthly;
                case ServicePeriodEnum.Yearly:
                    return CustomerServicesPeriod.Yearly;
                default:
                    return CustomerServicesPeriod.Unknown;
            }
        }

        /// <summary>
        /// This is the inverse of ToCustomerServicesPeriod, and unlisted values fall back to
        /// Unknown in the same way. A period added to one enum needs a case in both methods.
        /// </summary>
        public static ServicePeriodEnum ToServicePeriodEnum(this CustomerServicesPeriod csp)
        {
            switch (csp)
            {
                case CustomerServicesPeriod.Once:
                    return ServicePeriodEnum.Once;
                case CustomerServicesPeriod.Hourly:
                    return ServicePeriodEnum.Hourly;
                case CustomerServicesPeriod.Daily:
                    return ServicePeriodEnum.Daily;
                case CustomerServicesPeriod.Weekly:
                    return ServicePeriodEnum.Weekly;
                case CustomerServicesPeriod.Monthly:
                    return ServicePeriodEnum.Monthly;
                case CustomerServicesPeriod.Yearly:
                    return ServicePeriodEnum.Yearly;
                default:
                    return ServicePeriodEnum.Unknown;
            }
        }

        /// <summary>
        /// Opens and disposes a new connection on each call. It returns an empty list when the
        /// service has no history.
        /// </summary>
        public static List<CustomerServiceHistoryItemModel> GetHistory(this CustomerServiceModel csm)
        {
            List<CustomerServiceHistoryItemModel> result = new List<CustomerServiceHistoryItemModel>();

            using (SqlConnection tariscopeConnection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in DAL.Services.Instance(tariscopeConnection).GetHistory(csm.ID))
                {
                    // Only these four fields are copied from each history row.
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
