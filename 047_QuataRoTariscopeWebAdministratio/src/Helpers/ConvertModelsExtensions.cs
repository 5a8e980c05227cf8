/*
 * Turns a database Abonent into the API Subscriber shape. The abonent's address is read in a
 * separate query and its fields are flattened into the same object.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using Subscriber = QuataRo.Tariscope.WebAdministration.Models.Api.Subscriber;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    ///<summary>
    /// Преобразований типов данных: Веб-элементов и элементов БД
    ///</summary>
    public static class ConvertModelsExtensions
    {
        #region API

        public static Subscriber ToApiModel(this Abonent abonent)
        {
            Address Address = null;
            // Each call opens its own connection just for this lookup and closes it before the
            // model is built.
            using (var sqlConnection = TariscopeSettings.Connection.GetConnection())
            {
                Address = Addresses.Instance(sqlConnection).First(abonent.ID);
            }

            // With no address row, every address field becomes an empty string rather than null.
            // Dates use the round-trip "o" format, a missing ContractDate stays null, and enum
            // values are sent as their integer codes.
            return new Subscriber
            {
                abonenttype = abonent.AbonentType,
                accountId = abonent.GetAccountId,
                area = Address?.Area ?? "",
                authcode = abonent.AuthCode,
                bankaccount = abonent.BankAccount,
                bankmfo = abonent.BankMFO,
                birthday = abonent.Birthday.ToString("o"),
                building = Address?.Building ?? "",
                city = Address?.City ?? "",
                code = abonent.Code,
                contractdate = abonent.ContractDate?.ToString("o"),
                contractid = abonent.ContractID,
                deliverytype = (int)abonent.DeliveryType,
                description = abonent.Description,
                email = abonent.EMail,
                flat = Address?.Flat ?? "",
                floornumber = Address?.FloorNumber ?? "",
                fullname = abonent.FullName,
                gender = (int)abonent.Gender,
                house = Address?.House ?? "",
                id = abonent.ID,
                information = abonent.Information,
                ispublic = abonent.IsPublic,
                personalcode = abonent.PersonalCode,
                privilegesdiscount = abonent.PrivilegesDiscount,
                privilegesinfo = abonent.PrivilegesInfo,
                street = Address?.Street ?? "",
                taxcode = abonent.TaxCode,
                zipcode = Address?.ZipCode ?? "",
            };
        }

        #endregion
    }
}
