/*
 * Serves the subscriber-facing personal area: it reads and updates abonent records, addresses,
 * contacts, avatars and tariff plan details, checks whether an abonent exists or is active, and
 * signs abonents in. Each method opens its own connection from TariscopeSettings.Connection and
 * disposes it before returning, so calls share no database state and can be made in any order.
 * Sign-in takes one of two paths, chosen by PASettings.Instance.Authentication. With AD, the
 * directory checks the password and the database only supplies the abonent. Otherwise the stored
 * password hash is compared. A successful sign-in of an active abonent ends in GenerateJwtToken,
 * which signs a token with a key taken from the injected LicenseService.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Security.Claims;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.IdentityModel.Tokens;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.AD;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared.Components;
using System.IdentityModel.Tokens.Jwt;
using QuataRo.Tariscope.WebAdministration.Settings.Enums;
using QuataRo.Tariscope.Common;
using Abonent = QuataRo.Tariscope.WebAdministration.Models.PersonalArea.Abonent;

namespace QuataRo.Tariscope.WebAdministration.Services
{
    public class AbonentUsersManager
    {
        public const string ABONENT_AUTH_KEY = "TS.AB.Session";
        /// <summary>
        /// Value stored in AuxIDs.AuxID to mark rows whose TelephoneType column holds a sign-in
        /// name. IsExistAbonent and Get(string, bool, bool) compare that column with the email
        /// argument only on rows carrying this tag.
        /// </summary>
        public const string AD_AUTH_AUX_ID = "AD_Domain";
        /// <summary>
        /// Supplies the serial key that GenerateJwtToken turns into the token signing key.
        /// </summary>
        private readonly LicenseService licenseService;

        public AbonentUsersManager(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        /// <summary>
        /// Maps each department returned by LoadSubordinates for the abonent to its name, keyed by
        /// department ID. ToDictionary throws if two returned departments share an ID.
        /// </summary>
        public Dictionary<int,string> GetSubordinateGroups(int AbonentID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Departments.Instance(conn).LoadSubordinates(AbonentID).ToDictionary(x => x.ID, y=>y.Name);
            }

        }

        /// <summary>
        /// Returns the root ID together with every descendant ID, walking Departments.ParentId
        /// links downward with a recursive CTE. For example, root 5 with child 7, whose child is 9,
        /// gives 5, 7 and 9. A root ID that does not exist gives an empty list. The query has no
        /// ORDER BY, so the order of IDs is not fixed. Level counts depth from 1 at the root but is
        /// not returned.
        /// </summary>
        public List<int> GetSubdepartments(int RootDepartment)
        {
            List<int> result = new List<int>();
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                string Query = $@"WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level
                                                   FROM Departments ROOT WHERE ROOT.Id={RootDepartment} UNION ALL
                                                   SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1
                                                   FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id
                                                   WHERE CHILD.ParentId IS NOT NULL)
                                                   SELECT Id  FROM TREE";
                using (SqlCommand cmd = MSSQL.NewQuery(conn, Query))
                {
                    using (SqlDataReader R = cmd.ExecuteReader())
                    {
                        while (R.Read())
                        {
                            result.Add(Convert.ToInt32(R[0]));
                        }
                    }
                }
            }
            return result;
        }

        public QuataRo.Tariscope.DAL.Abonent GetDatabaseAbonent(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Abonents.Instance(conn).Details(ID);
            }
        }
        /// <summary>
        /// Under AD authentication, an AuxIDs row tagged AD_AUTH_AUX_ID whose TelephoneType equals
        /// the email is checked first, and a match returns true at once. Otherwise, or when there
        /// is no such row, Abonents.Email decides. A null email is sent as an empty string, so it
        /// matches only empty stored values.
        /// </summary>
        public bool IsExistAbonent(string Email)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                if (PASettings.Instance.Authentication == AuthType.AD)
                {
                    using (SqlCommand ADCmd = MSSQL.NewQuery(conn, "select Count(ID) from AuxIDs where TelephoneType=@email and AuxID='" + AD_AUTH_AUX_ID + "'"))
                    {
                        ADCmd.Parameters.AddWithValue("@email", Email ?? "");
                        int ADCount = (int)ADCmd.ExecuteScalar();
                        if (ADCount > 0)
                        {
                            return true;
                        }
                    }
                }
                using (SqlCommand cmd = MSSQL.NewQuery(conn, "select Count(ID) from abonents where Email=@email"))
                {
                    cmd.Parameters.AddWithValue("@email", Email ?? "");
                    return (int)cmd.ExecuteScalar() > 0;
                }
            }
        }



        /// <summary>
        /// Returns null when no abonent has this ID. The stored password hash is copied into
        /// PasswordHash only when IncludePassword is true; otherwise that property is left unset.
        /// </summary>
        public Abonent Get(int ID, bool IncludePassword)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand cmd = MSSQL.NewQuery(conn, $"select FullName, Email, Password, AvatarBase64 from Abonents where ID={ID}"))
                {
                    using (SqlDataReader R = cmd.ExecuteReader())
                    {
                        if (R.HasRows && R.Read())
                        {
                            var result = new Abonent
                            {
                                ID = ID,
                                Email = DataReader.GetString(R, "Email"),
                                Name = DataReader.GetString(R, "FullName"),
                                AvatarBase64 = DataReader.GetString(R, "AvatarBase64"),
                            };
                            if (IncludePassword)
                            {
                                result.PasswordHash = DataReader.GetString(R, "Password");
                            }
                            return result;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// With IsAD, the left join also finds an abonent through an AuxIDs row tagged
        /// AD_AUTH_AUX_ID whose TelephoneType equals the email. If several rows match, only the
        /// first row read is used, and the query has no ORDER BY to fix which one that is. Returns
        /// null when nothing matches.
        /// </summary>
        public Abonent Get(string Email, bool IncludePassword, bool IsAD)
        {
            string Query;
            if (IsAD)
                Query =
                    "select A.ID, FullName, Email, Password, AvatarBase64 from Abonents A left join AuxIDs Aux on A.ID = Aux.AbonentID where Email=@email" +
                    " or (Aux.TelephoneType = @email and Aux.AuxID = '" + AD_AUTH_AUX_ID + "')";
            else
                Query = "select ID, FullName, Email, Password, AvatarBase64 from Abonents where Email=@email";
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand cmd = MSSQL.NewQuery(conn, Query))
                {
                    cmd.Parameters.AddWithValue("@email", Email ?? "");
                    using (SqlDataReader R = cmd.ExecuteReader())
                    {
                        if (R.HasRows && R.Read())
                        {
                            var result = new Abonent
                            {
                                ID = DataReader.GetInt32(R, "ID"),
                                Email = DataReader.GetString(R, "Email"),
                                Name = DataReader.GetString(R, "FullName"),
                                AvatarBase64 = DataReader.GetString(R, "AvatarBase64"),
                            };
                            if (IncludePassword)
                            {
                                result.PasswordHash = DataReader.GetString(R, "Password");
                            }
                            return result;
                        }
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// An abonent counts as active when today's date, written as a yyyyMMdd literal, lies
        /// between ConnectDate and DisconnectDate, with both comparisons inclusive. An unknown ID
        /// gives a count of 0 and so returns false.
        /// </summary>
        public bool IsActive(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                string Query = $@"select count(ID) from abonents where ID={ID} and ConnectDate <= '{DateTime.Now:yyyyMMdd}' and DisconnectDate >= '{DateTime.Now:yyyyMMdd}'";
                using (SqlCommand cmd = MSSQL.NewQuery(conn, Query))
                {
                    return (int)cmd.ExecuteScalar() > 0;
                }
            }
        }

        /// <summary>
        /// Runs three checks in order: the current password must hash to the stored value, the new
        /// password must not be blank, and the confirmation must equal it. The first check that
        /// fails returns its message and nothing is saved. On success both the Password and the
        /// PasswordMVC hashes are written in one SaveChanges call, so the two columns stay in step.
        /// </summary>
        public AbonentEditPasswordResult UpdatePassword(AbonentEditDataModel model)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var AbonentsManager = Abonents.Instance(conn);
                var dbAbonent = AbonentsManager.Details(model.ID);
                if (dbAbonent.Password != Abonents.GetPasswordHashString(model.CurrentPassword))
                {
                    return new AbonentEditPasswordResult { IsSuccess = false, Message = "Incorrect current poassword" };
                }
                if (string.IsNullOrWhiteSpace(model.NewPassword))
                {
                    return new AbonentEditPasswordResult { IsSuccess = false, Message = "Password cannot be empoty" };
                }
                if (model.NewPassword != model.ConfirmPassword)
                {
                    return new AbonentEditPasswordResult { IsSuccess = false, Message = "Password are not match" };
                }
                var data = new Dictionary<string, object>
                {
                    {
                        "Password",
                        Abonents.GetPasswordHashString(model.NewPassword)
                    },
                    {
                        "PasswordMVC",
                        Abonents.GetPasswordHashStringMVC(model.NewPassword)
                    }
                };
                AbonentsManager.SaveChanges(model.ID, data);
                return new AbonentEditPasswordResult { IsSuccess = true };

            }
        }
        /// <summary>
        /// Null personal, company and tax codes are saved as empty strings, while the bank account
        /// and bank code are passed on as given. Only the abonent's first address is touched. If
        /// the abonent has none, a new address named Resource.Address is created from the model;
        /// otherwise the existing one is overwritten field by field. The address is written before
        /// the abonent fields.
        /// </summary>
        public void UpdateAbonent(AbonentEditDataModel model)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var AbonentsManager = Abonents.Instance(conn);
                var AddressesManager = Addresses.Instance(conn);
                var data = new Dictionary<string, object>
                {
                    {"fullname", model.Name},
                    {"personalcode", model.PersonalCode??"" },
                    {"code", model.Code??"" },
                    {"taxcode", model.TaxCode??"" },
                    {"bankaccount",model.BankAccount},
                    {"bankmfo",model.BankCode}
                };
                var dbAddress = AddressesManager.First(model.ID);
                if (dbAddress == null)
                {
                    AddressesManager.AddAbonentAddress(model.ID, new Address
                    {
                        Area = model.Area,
                        Building = model.Building,
                        City = model.City,
                        Flat = model.Flat,
                        FloorNumber = model.Floor,
                        House = model.House,
                        Street = model.Street,
                        ZipCode = model.Zip,
                        Name = Resource.Address
                    });
                }
                else
                {
                    dbAddress.Street = model.Street;
                    dbAddress.ZipCode = model.Zip;
                    dbAddress.Area = model.Area;
                    dbAddress.Building = model.Building;
                    dbAddress.City = model.City;
                    dbAddress.Flat = model.Flat;
                    dbAddress.FloorNumber = model.Floor;
                    dbAddress.House = model.House;
                    AddressesManager.Update(dbAddress);
                }

                AbonentsManager.SaveChanges(model.ID, data);

            }
        }

        /// <summary>
        /// The caller passes raw base64 without a header. It is stored with a PNG data URI prefix,
        /// so for example "abc" is saved as data:image/png;base64,abc and can be used directly as
        /// an image source.
        /// </summary>
        public void UpdateAvatar(int UserId, string Base64)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand AddCmd = MSSQL.NewQuery(conn, $"UPDATE Abonents SET AvatarBase64=@avatar where ID={UserId}"))
                {
                    AddCmd.Parameters.AddWithValue("@avatar", "data:image/png;base64," + Base64);
                    AddCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Replaces the abonent's contact list: every existing contact is deleted first, then each
        /// given string is added with the Resource.PersonalArea label. An empty list therefore
        /// removes all contacts. A null list throws in the second loop, after the deletions have
        /// already run.
        /// </summary>
        public void UpdateContacts(int UserID, List<string> Contacts)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var manager = new AbonentContacts(conn);
                var dbContacts = manager.Load(UserID);
                foreach (var contact in dbContacts)
                {
                    manager.Delete(contact);
                }
                foreach (var contact in Contacts)
                {
                    manager.Add(UserID, contact, Resource.PersonalArea, "");
                }
            }
        }

        /// <summary>
        /// Fills the model with the plan that is valid now. Plan IDs above 1 count as a real rate
        /// plan with a comma-joined list of service names; ID 1 or lower gives IsRatePlan false and
        /// an empty service list. The connection date is the latest history entry for that plan
        /// whose FromDate is not in the future. For example, with entries for the same plan two and
        /// five months ago, it is the one from two months ago. When there is no such entry it is
        /// DateTime.MinValue.
        /// </summary>
        public AbonentPersonalDataModel UpdateRateSettings(AbonentPersonalDataModel model)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var PlanManager = new Planes(conn);
                var PlanServicesManager = new PlaneServices(conn);
                var HistoryManager = PlanHistory.Instance(conn);
                var PlanValid = HistoryManager.GetPlanForDate(model.ID,DateTime.Now,true);
                var plan = PlanManager.Details(PlanValid);
                var planhistory = HistoryManager.Load(model.ID, true);
                var activationDate = planhistory
                    .OrderByDescending(x => x.FromDate)
                    .FirstOrDefault(x => x.PlanId == PlanValid && x.FromDate <= DateTime.Now)?
                    .FromDate ?? DateTime.MinValue;
                var planServices = PlanValid > 1 ? string.Join(", ", PlanServicesManager.Load(PlanValid)
                    .Select(x => x.ServiceName)) : "";
                model.IsRatePlan = PlanValid > 1;
                model.RatePlanID = PlanValid;
                model.PlanDescription = plan?.Description;
                model.PlanServices = planServices;
                model.RatePlaneConnection = activationDate;
               

            }
            return model;
        }

        /// <summary>
        /// With AD, the directory verifies the credentials, and the abonent is then looked up by
        /// email or AD alias. IsValidPassword is false when the directory accepts the login but no
        /// abonent is found. Without AD, the password hash is compared only for an abonent that is
        /// active. In both paths a token is issued only for an active abonent, and IsSuccess stays
        /// false otherwise.
        /// </summary>
        public async Task<AbonentAuthenticateResponse> Authenticate(UserLoginModel model, string IP)
        {
            var result = new AbonentAuthenticateResponse() { IsAD = PASettings.Instance.Authentication == AuthType.AD };
            Abonent user;
            if (result.IsAD)
            {
                AccountAuthenticationResponse adAuthResponse = AD.ActiveDirectory.Authenticate(PASettings.Instance.ADDomain, model.Email, model.Password);
                if (adAuthResponse == AccountAuthenticationResponse.Success)
                {
                    result.IsADSuccess = true;
                    user = Get(model.Email, false, result.IsAD);
                    if (user != null)
                    {
                        result.IsActiveAbonent = IsActive(user.ID);
                        if (result.IsActiveAbonent)
                        {
                            var jtoken = await GenerateJwtToken(user, model, IP);
                            result.UserID = user.ID;
                            result.Token = jtoken;
                            // ValidTime uses the same day count as the Expires value in
                            // GenerateJwtToken: 30 days with RememberMe, otherwise
                            // ApiTokenDaysValid. The two must be changed together.
                            result.ValidTime = TimeSpan.FromDays(model.RememberMe ? 30 : TariscopeSettings.Server.ApiTokenDaysValid);
                            result.IsSuccess = true;
                        }
                    }
                    else
                    {
                        result.IsValidPassword = false;
                    }
                }
                else
                {
                    result.IsSuccess = false;
                    // The resource key is built from the enum name, for example ADCON_Success.
                    // A missing key gives null.
                    result.ADErrorMessage = Resource.ResourceManager.GetString(
                        string.Format("ADCON_{0}", adAuthResponse.ToString()));
                }
            }
            else
            {
                using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
                {
                    user = Get(model.Email, true, result.IsAD);
                    if (user == null)
                    {
                        result.IsValidPassword = false;
                    }
                    else if (IsActive(user.ID))
                    {
                        result.IsActiveAbonent = true;
                        // A blank stored hash is rejected even when it equals the computed hash,
                        // so abonents without a stored password cannot sign in this way.
                        if (user != null && user.PasswordHash == Abonents.GetPasswordHashString(model.Password) &&
                            !string.IsNullOrWhiteSpace(user.PasswordHash))
                        {
                            result.IsValidPassword = true;
                            var jtoken = await GenerateJwtToken(user, model, IP);
                            result.UserID = user.ID;
                            result.Token = jtoken;
                            result.ValidTime = TimeSpan.FromDays(model.RememberMe
                                ? 30
                                : TariscopeSettings.Server.ApiTokenDaysValid);
                            result.IsSuccess = true;
                        }
                        else
                        {
                            result.IsValidPassword = false;
                        }
                    }
                    else
                    {
                        result.IsActiveAbonent = false;
                    }
                }
            }

            return result;
        }
        /// <summary>
        /// Delegates to the private writer. Any failure surfaces as the exception that method
        /// throws.
        /// </summary>
        public void UpdateCategory(int abonentId, string destination, int categoryId, DateTime date)
        {
            UpdateCategoryInAbonentCategories(abonentId, destination, categoryId, date);
        }

        /// <summary>
        /// Calls the ab_mc_abonentcategories_add stored procedure with the abonent, category,
        /// destination and date. Zero affected rows is treated as failure: the error is logged and
        /// a plain Exception is thrown.
        /// </summary>
        private void UpdateCategoryInAbonentCategories(int abonentId, string destination, int categoryId, DateTime date)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand cmd = MSSQL.NewCommand(conn, "ab_mc_abonentcategories_add", true))
                {
                    cmd.Parameters["@abonentid"].Value = abonentId;
                    cmd.Parameters["@categoryid"].Value = categoryId;
                    cmd.Parameters["@destination"].Value = destination;
                    cmd.Parameters["@recdate"].Value = date;
                    var rowsEffected = cmd.ExecuteNonQuery();
                    if (rowsEffected == 0)
                    {
                        Logger.Error("Error occurred while trying to add/update abonent category");
                        throw new Exception();
                    }
                }
            }
        }

        /// <summary>
        /// Builds a signed JWT carrying the abonent ID and the client IP as "id" and "ip" claims,
        /// with fixed issuer and audience strings that the validating side must match. It is signed
        /// with HMAC-SHA256, using the ASCII bytes of the license serial key as the symmetric key.
        /// Expiry is computed in UTC from the same day count Authenticate reports as ValidTime.
        /// </summary>
        private async Task<string> GenerateJwtToken(Abonent user, UserLoginModel model, string IP)
        {
            var tokenHandler = new JwtSecurityTokenHandler();
            // Encoding.ASCII replaces any non-ASCII character of the serial key with '?', so the
            // key bytes depend only on its ASCII form.
            var key = Encoding.ASCII.GetBytes(await licenseService.SerialKey());
            var tokenDescriptor = new SecurityTokenDescriptor
            {
                Subject = new ClaimsIdentity(new[]
                {
                    new Claim("id", user.ID.ToString()),
                    new Claim("ip", IP)
                }),
                Expires = DateTime.UtcNow.AddDays(model.RememberMe ? 30 : TariscopeSettings.Server.ApiTokenDaysValid),
                Issuer = "Example Vendor",
                Audience = "Personal Area",
                SigningCredentials =
                    new SigningCredentials(new SymmetricSecurityKey(key) { CryptoProviderFactory = Helpers.SerialKeyCryptoProviderFactory.Instance },
                        "http://www.w3.org/2001/04/xmldsig-more#hmac-sha256")
            };
            var token = tokenHandler.CreateToken(tokenDescriptor);
            return tokenHandler.WriteToken(token);
        }
    }
}
