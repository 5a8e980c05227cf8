/*
 * Manages the REST API accounts stored in the database. Each data method opens its own connection
 * from TariscopeSettings, calls the ApiUsers data layer and disposes the connection before it
 * returns. Authenticate looks the account up by name, compares password hashes and issues a signed
 * token whose "id" and "ip" claims tie it to the account and the caller's address. Load filters in
 * memory after reading every account, and Sort orders the result by the column and direction kept
 * in the CookieBase base class. The export members read ForExport, which must be assigned before
 * an exporter asks for rows or cells.
 */
using Microsoft.Data.SqlClient;
using Microsoft.IdentityModel.Tokens;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Security.Claims;
using System.Text;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Services
{
    /// <summary>
    /// The REST API accounts: sign-in with a JWT bound to the client address, the account list
    /// with its cookie sort state, editing, claims and export.
    /// </summary>
    public class ApiUsersManager : CookieBase<ApiUser>, IExport, ITariscopeExportTable
    {
        private readonly LicenseService licenseService;

        /// <summary>
        /// The header order fixes the column indexes used by GetCellText and ColumnsCount: index 0
        /// is Username and index 1 is Description.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Username", "Description" };

        /// <summary>
        /// Created on first use, so the export styles are built only when a table or cell style is
        /// requested.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ApiUsersManager(LicenseService licenseService) : base("ApiUsers")
        {
            this.licenseService = licenseService;
        }

        /// <summary>
        /// Gives the base an empty column map, so this list has no optional columns to show or
        /// hide.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }

        public override List<ApiUser> Sort(List<ApiUser> list)
        {
            // Any other column name, including none, returns the input list unchanged and
            // unordered.
            switch (SortColumnName)
            {
                case "Username":
                    return IsAsc ? list.OrderBy(item => item.Username).ToList() : list.OrderByDescending(item => item.Username).ToList();
                case "Description":
                    return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
            }
            return list;
        }

        /// <summary>
        /// Checks the name and the password's SHA-256 hash; on success returns a token signed with
        /// the licence serial key, with the account ID and the client address as claims. Null
        /// when the name or the password is wrong.
        /// </summary>
        public async Task<AuthenticateResponse> Authenticate(AuthenticateRequest model, string IP)
        {
            // With a null model, Get receives null and returns null, so the check below stops
            // before model.password is read.
            var user = Get(model?.username);
            // An unknown name and a wrong or empty password all give the same null result, so the
            // caller cannot tell which one failed.
            if (user == null || string.IsNullOrEmpty(model.password) || user.PasswordHash != PasswordHelper.GetSHA256(model.password))
            {
                return null;
            }
            // For example, an ApiTokenDaysValid of 30 gives a 30-day span, used both for the
            // token's expiry counted from now in UTC and as valid_time in the response.
            var validTime = TimeSpan.FromDays(TariscopeSettings.Server.ApiTokenDaysValid);
            return new AuthenticateResponse
            {
                user_id = user.ID,
                token = await GenerateJwtToken(user, IP, validTime),
                valid_time = validTime
            };
        }

        private async Task<string> GenerateJwtToken(ApiUser user, string IP, TimeSpan validTime)
        {
            var tokenHandler = new JwtSecurityTokenHandler();
            // The key below carries SerialKeyCryptoProviderFactory, so the HMAC-SHA256 is built
            // from the serial key bytes as they are; tokens only validate where the same key and
            // factory are used.
            var key = Encoding.ASCII.GetBytes(await licenseService.SerialKey());
            // The issuer and audience differ from the ones AbonentsMiddleware checks, so an API
            // token is refused as a personal-area token.
            var tokenDescriptor = new SecurityTokenDescriptor
            {
                Subject = new ClaimsIdentity(new[]
                {
                    new Claim("id", user.ID.ToString()),
                    new Claim("ip", IP)
                }),
                Expires = DateTime.UtcNow.Add(validTime),
                // Issuer and audience are the ones JwtMiddleware validates.
                Issuer = "Example Vendor Ltd",
                Audience = "Tariscope",
                SigningCredentials = new SigningCredentials(new SymmetricSecurityKey(key) { CryptoProviderFactory = Helpers.SerialKeyCryptoProviderFactory.Instance }, SecurityAlgorithms.HmacSha256Signature)
            };
            return tokenHandler.WriteToken(tokenHandler.CreateToken(tokenDescriptor));
        }

        /// <summary>
        /// All accounts whose name or description contains the search text (case-insensitive);
        /// an empty text gives all.
        /// </summary>
        public List<ApiUser> Load(string search)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var list = ApiUsers.Instance(connection).Load();
                if (string.IsNullOrWhiteSpace(search))
                {
                    return list;
                }
                // Null names or descriptions count as empty text; for example, the search "rep"
                // matches a Username "Report" or a Description "Monthly REPORTS".
                return list.FindAll(x => (x.Username ?? "").Contains(search, StringComparison.OrdinalIgnoreCase)
                                      || (x.Description ?? "").Contains(search, StringComparison.OrdinalIgnoreCase));
            }
        }

        public ApiUser Get(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return ApiUsers.Instance(connection).Details(ID);
            }
        }

        public ApiUser Get(string Username)
        {
            // Blank names return null without a database round trip, which also covers
            // Authenticate's null-model case.
            if (string.IsNullOrWhiteSpace(Username))
            {
                return null;
            }
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return ApiUsers.Instance(connection).Details(Username);
            }
        }

        public void AddApiUser(string Username, string Description, string PasswordHash)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                ApiUsers.Instance(connection).Add(Username, Description, PasswordHash);
            }
        }

        public void UpdateApiUser(int ID, string Username, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                ApiUsers.Instance(connection).Update(ID, Username, Description);
            }
        }

        public void UpdateApiUser(int ID, string PasswordHash)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                ApiUsers.Instance(connection).UpdatePassword(ID, PasswordHash);
            }
        }

        /// <summary>
        /// Stores the claims that are ticked in the model, replacing the account's previous set.
        /// </summary>
        public void UpdateClaims(int ID, UpdateClaimsModel model)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Only ticked entries are passed, so {"read": true, "write": false} stores just
                // "read"; a null model or claims map passes an empty list.
                ApiUsers.Instance(connection).UpdateClaims(ID, (model?.Claims ?? new Dictionary<string, bool>()).Where(x => x.Value).Select(x => x.Key).ToList());
            }
        }

        public void DeleteUser(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                ApiUsers.Instance(connection).Delete(ID);
            }
        }

        #region Export
        public ExportTo Format { get; set; }

        public List<ApiUser> ForExport { get; set; }

        public int ColumnsCount => ColumnHeaders.Length;

        public int RowsCount => ForExport.Count;

        /// <summary>
        /// Every cell is exported as text, whatever its content.
        /// </summary>
        public Type GetCellType(int row, int column) => typeof(string);

        public string GetColumnName(int column) => ColumnHeaders[column];

        public int GetColumnWidth(int column) => 400;

        public int GetColumnHeadersHeight() => 30;

        public bool GetColumnVisible(int column) => true;

        public bool GetRowVisible(int row) => true;

        public int GetRowHeight(int row) => 20;

        public string GetCellText(int row, int column)
        {
            // A column outside 0 and 1 gets an empty string instead of an exception, and null
            // fields also export as empty text.
            switch (column)
            {
                case 0:
                    return ForExport[row].Username ?? "";
                case 1:
                    return ForExport[row].Description ?? "";
            }
            return string.Empty;
        }

        public ExportStyle GetTableStyle() => Style.Value.GetRegularStyle();

        /// <summary>
        /// Row -1 is the header row and gets the head style; every data row uses the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column) => row == -1 ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        #endregion Export
    }
}
