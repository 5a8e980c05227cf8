/*
 * Handles sign-in for two kinds of account and the administrators' user management pages. Login
 * looks the e-mail up among Identity users first and uses subscriber authentication only when no
 * such user exists; Logout clears both the Identity cookie and the subscriber token cookie. Create
 * and Edit both go through the private Save, which validates, copies the form onto the
 * TariscopeUser, writes it and then brings its roles into line, and redisplays the form through
 * EditView on any failure. Export writes a temp file and keeps its path in the session under
 * EXPORT_FILE_KEY, which DownloadExport requires before sending the file. RoleFlags ties each role
 * name to a bool property of EditUserModel, read and written by reflection.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Sign-in and sign-out of the administrators (Identity cookie) and of the subscribers (a
    /// token in the ABONENT_AUTH_KEY cookie, read back by AbonentsMiddleware), and the access
    /// denied and licence overflow pages. The default route leads here. The administrators also
    /// manage the Identity users here: list with export, create, edit, delete.
    /// </summary>
    public class AccountController : TariscopeController
    {
        private readonly SignInManager<TariscopeUser> signInManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly AbonentUsersManager abonentUsersManager;
        private readonly UsersManager usersManager;
        /// <summary>
        /// Set by the export event handler during Export and read once Save has finished; a
        /// controller instance lives for one request, so it reflects only that request's export.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key holding the path of the file produced by the last export of this session.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeUsersExportFile";

        /// <summary>
        /// The roles behind EditUserModel's Role_ flags.
        /// </summary>
        private static readonly Dictionary<string, string> RoleFlags = new Dictionary<string, string>
        {
            [TariscopeDatabaseInitializer.ADMIN_ROLE] = nameof(EditUserModel.Role_Admin),
            [TariscopeDatabaseInitializer.SIMPLE_USER_ROLE] = nameof(EditUserModel.Role_SimpleUser),
            [TariscopeDatabaseInitializer.COMP_USER_ROLE] = nameof(EditUserModel.Role_ComplicatedUser),
            [TariscopeDatabaseInitializer.EMPLOYEE_ROLE] = nameof(EditUserModel.Role_Employee),
            [TariscopeDatabaseInitializer.DB_ADMIN_ROLE] = nameof(EditUserModel.Role_Db_Admin),
            [TariscopeDatabaseInitializer.DB_USER_ROLE] = nameof(EditUserModel.Role_Db_User),
            [TariscopeDatabaseInitializer.REPORT_USER_ROLE] = nameof(EditUserModel.Role_Rp_User),
            [TariscopeDatabaseInitializer.ISSUE_USER_ROLE] = nameof(EditUserModel.Role_Is_User),
            [TariscopeDatabaseInitializer.OBSERVER_USER_ROLE] = nameof(EditUserModel.Role_Ob_User),
            [TariscopeDatabaseInitializer.DASHBOARD_USER_ROLE] = nameof(EditUserModel.Role_Ds_User),
            [TariscopeDatabaseInitializer.AI_USER_ROLE] = nameof(EditUserModel.Role_Ai_User)
        };

        /// <summary>
        /// The menu items a user can be denied: the IDs that AccessMenuItems knows.
        /// </summary>
        private static readonly string[] MenuItems =
        {
            "deny_RObs", "deny_LCalls", "deny_Sql", "deny_Log", "deny_Netflow", "deny_Devc", "deny_Subs", "deny_RSubs",
            "deny_CustomerServicesBdls", "deny_CallsImpr", "deny_CallsTrans", "deny_SvcRate", "deny_AccSum", "deny_Categories",
            "deny_Nodes", "deny_HotelSystem", "deny_ViewConfig", "deny_GeneralReports", "deny_Services", "deny_TariscopeTasks",
            "deny_ProvidersAndRates", "deny_RatePlanes", "deny_CustomerServices", "deny_Tax", "deny_CurrencyRates",
            "deny_SysVarTitle", "deny_NotificationAndMailingTitle", "deny_DicTitle", "deny_Payments", "deny_License"
        };

        public AccountController(SignInManager<TariscopeUser> signInManager, UserManager<TariscopeUser> userManager, AbonentUsersManager abonentUsersManager, UsersManager usersManager)
        {
            this.signInManager = signInManager;
            this.userManager = userManager;
            this.abonentUsersManager = abonentUsersManager;
            this.usersManager = usersManager;
        }

        [HttpGet, AllowAnonymous]
        public IActionResult Login(string ReturnUrl = null)
        {
            // The return URL goes into the view so the login form posts it back.
            ViewBag.ReturnUrl = ReturnUrl;
            return View(new UserLoginModel());
        }

        /// <summary>
        /// An administrator's account is tried first; otherwise the subscriber with that e-mail
        /// signs in to the personal area. Any failure shows the login page again.
        /// </summary>
        [HttpPost, AllowAnonymous]
        [ValidateAntiForgeryToken]
        public async Task<IActionResult> Login(UserLoginModel model, string ReturnUrl = null)
        {
            // Kept in ViewBag again so a redisplayed form still carries it.
            ViewBag.ReturnUrl = ReturnUrl;
            if (!ModelState.IsValid)
            {
                return View(model);
            }

            // The Identity lookup picks the branch: an administrator's e-mail never reaches
            // subscriber authentication, even when the password is wrong.
            var user = await userManager.FindByEmailAsync(model.Email);
            if (user != null)
            {
                // lockoutOnFailure is false, so failed attempts do not count towards a lockout;
                // RememberMe makes the cookie persistent.
                var result = await signInManager.PasswordSignInAsync(user, model.Password, model.RememberMe, lockoutOnFailure: false);
                if (result.Succeeded)
                {
                    model.Email.WriteStatus(this, "Sign In.");
                    // Only a local ReturnUrl is followed, otherwise "/Home"; LocalRedirect throws
                    // on a non-local URL, so the check keeps it from throwing.
                    return LocalRedirect(Url.IsLocalUrl(ReturnUrl) ? ReturnUrl : "/Home");
                }
            }
            else
            {
                // The client's IP address is passed along, or an empty string when the connection
                // has none.
                var abonent = await abonentUsersManager.Authenticate(model, HttpContext.Connection.RemoteIpAddress?.ToString() ?? "");
                if (abonent.IsSuccess)
                {
                    // The token cookie is HttpOnly and expires ValidTime after the current UTC
                    // time.
                    Response.Cookies.Append(AbonentUsersManager.ABONENT_AUTH_KEY, abonent.Token, new CookieOptions
                    {
                        HttpOnly = true,
                        Expires = DateTimeOffset.UtcNow.Add(abonent.ValidTime)
                    });
                    model.Email.WriteStatus(this, "Sign In to the personal area.");
                    return LocalRedirect(Url.IsLocalUrl(ReturnUrl) ? ReturnUrl : "/PersonalArea");
                }
                // A non-empty ADErrorMessage is shown in place of the generic login error.
                if (!string.IsNullOrEmpty(abonent.ADErrorMessage))
                {
                    ModelState.AddModelError(string.Empty, abonent.ADErrorMessage);
                    return View(model);
                }
            }

            // Also reached when an administrator's password is wrong.
            ModelState.AddModelError(string.Empty, Resources.Resource.InvalidLoginAtempt);
            return View(model);
        }

        [HttpGet, HttpPost, AllowAnonymous]
        public async Task<IActionResult> Logout()
        {
            // Both sign-outs run whichever kind of account is signed in.
            await signInManager.SignOutAsync();
            Response.Cookies.Delete(AbonentUsersManager.ABONENT_AUTH_KEY);
            return RedirectToAction(nameof(Login));
        }

        [HttpGet, AllowAnonymous]
        public IActionResult AccessDenied()
        {
            return View();
        }

        /// <summary>
        /// Shown when the database holds more subscribers than the licence allows.
        /// </summary>
        [HttpGet, AllowAnonymous]
        public IActionResult Overflow()
        {
            return View();
        }

        [HttpGet, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public IActionResult Users()
        {
            return View();
        }

        [HttpGet, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Load()
        {
            // Saved sort settings are read before Sort orders the loaded users.
            usersManager.ReadCookies(Request, Response);

            return PartialView("UsersTable", usersManager.Sort(await LoadUsers()));
        }

        [HttpPost, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public IActionResult SetSort(string colName)
        {
            usersManager.ReadCookies(Request, Response);
            usersManager.SetSort(Response, colName);

            return Json(new { Success = true });
        }

        [HttpPost, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // The manager receives the user list, and column headers 1 and 2 are replaced with
                // localized texts before export.
                usersManager.Users = await LoadUsers();
                usersManager.ColumnHeaders[1] = Resource.Name;
                usersManager.ColumnHeaders[2] = Resource.Email;

                var manager = new TariscopeExportFileManager();
                // The handler stores the export outcome in ExportSuccess, which the JSON reply
                // reports after Save completes.
                manager.ExportResult += (s, e) => ExportSuccess = e.Successful;

                // CSV gets ".txt" appended to the temp name; any type other than html, csv or pdf
                // is exported as Excel.
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        usersManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        usersManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        usersManager.Format = ExportTo.Pdf;
                        break;
                    default:
                        usersManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(usersManager.Format, usersManager, ExportFilePath);

                LogHelper.WriteStatus(User, this, $"Export users to {type}");

                // The path is kept in the session so DownloadExport sends only the file this
                // session produced.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Success = ExportSuccess, File = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Any exception becomes a JSON reply with Success false and the exception's
                // message and stack trace.
                return Json(new { Success = false, Error = ex.Message, Trace = ex.StackTrace });
            }
        }

        /// <summary>
        /// Sends an exported file once and deletes it; only a file in the export temp folder.
        /// </summary>
        [HttpGet, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public FileResult DownloadExport(string file, string type)
        {
            // Three checks must hold: a non-blank name, the same directory as a fresh temp name
            // for the type once both are made absolute, and equality with the path stored in the
            // session.
            if (!string.IsNullOrWhiteSpace(file)
                && Path.GetDirectoryName(Path.GetFullPath(file)) == Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)))
                && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The file is read fully into memory and then deleted, so it is gone once the
                // bytes are returned.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                System.IO.File.Delete(file);

                // The download name uses the local time as yyyyMMddHHmmss and the requested type
                // as extension.
                return File(fileBytes, System.Net.Mime.MediaTypeNames.Application.Octet, $"Export_users_{DateTime.Now:yyyyMMddHHmmss}.{type}");
            }

            return null;
        }

        [HttpGet, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public IActionResult Create()
        {
            return EditView(new EditUserModel());
        }

        [HttpPost, ValidateAntiForgeryToken, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Create(EditUserModel model)
        {
            // A new user starts with the default avatar from the resources; Save with isNew true
            // requires a password.
            return await Save(model, new TariscopeUser { AvatarBase64 = Resource.UserDefaultAvatarBase64 }, true);
        }

        [HttpGet, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Edit(string id)
        {
            // A null id becomes an empty string before the lookup; an unknown user gives 404.
            var user = await userManager.FindByIdAsync(id ?? "");
            if (user == null)
                return NotFound();

            // The access maps are stored on the user as JSON strings and are deserialized back
            // into dictionaries for the form.
            var model = new EditUserModel
            {
                Id = user.Id,
                Name = user.Name,
                Mail = user.Email,
                AvatarBase64 = user.AvatarBase64,
                AllowAllDevices = user.AllowAllDevices,
                AllowAllDepartments = user.AllowAllDepartments,
                AllowAllNodes = user.AllowAllNodes,
                AllowedDevices = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? ""),
                AllowedDepartments = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? ""),
                AllowedNodes = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? ""),
                DenyMenuItems = JsonConvert.DeserializeObject<Dictionary<string, bool>>(user.DenyMenuItems ?? "")
            };
            var roles = await userManager.GetRolesAsync(user);
            // Each RoleFlags entry sets its bool property to whether the user holds that role;
            // nameof keeps the property names in step with the model.
            foreach (var role in RoleFlags)
            {
                typeof(EditUserModel).GetProperty(role.Value).SetValue(model, roles.Contains(role.Key));
            }

            return EditView(model);
        }

        [HttpPost, ValidateAntiForgeryToken, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Edit(EditUserModel model)
        {
            var user = await userManager.FindByIdAsync(model.Id ?? "");
            if (user == null)
                return NotFound();

            return await Save(model, user, false);
        }

        [HttpPost, ValidateAntiForgeryToken, Authorize(Roles = "admin"), TypeFilter(typeof(LicenseFilter))]
        public async Task<IActionResult> Delete(string id)
        {
            var user = await userManager.FindByIdAsync(id ?? "");
            if (user == null)
                return NotFound();

            await userManager.DeleteAsync(user);
            LogHelper.WriteStatus(User, this, $"User {user.Email} deleted.");

            return RedirectToAction(nameof(Users));
        }

        /// <summary>
        /// The users are copied into a list first, then roles are fetched one user at a time and
        /// joined with ", ".
        /// </summary>
        private async Task<List<UserModel>> LoadUsers()
        {
            var list = new List<UserModel>();
            foreach (var user in userManager.Users.ToList())
            {
                var roles = await userManager.GetRolesAsync(user);
                list.Add(new UserModel
                {
                    ID = user.Id,
                    Name = user.Name,
                    Mail = user.Email,
                    Role = string.Join(", ", roles),
                    IsAdmin = roles.Contains(TariscopeDatabaseInitializer.ADMIN_ROLE)
                });
            }
            return list;
        }

        /// <summary>
        /// The edit page with every node and device (those of the model allowed), the departments
        /// of each node and the menu items.
        /// </summary>
        private IActionResult EditView(EditUserModel model)
        {
            // Only devices flagged true are used; a null map counts as empty.
            var allowedDevices = (model.AllowedDevices ?? new Dictionary<int, bool>()).Where(x => x.Value).Select(x => x.Key);
            var manager = new TariscopeViewsManager();
            // The device IDs are joined with commas, so {3: true, 5: false, 7: true} becomes
            // "3,7".
            List<AllowedNodeModel> nodes = manager.GetDevices(string.Join(",", allowedDevices), true, null);
            foreach (var node in nodes)
            {
                // A node is marked allowed only when the map exists and maps its ID to true; a
                // missing ID gives false.
                node.IsAllowed = model.AllowedNodes != null && model.AllowedNodes.TryGetValue(node.ID, out bool allowed) && allowed;
            }
            ViewBag.Nodes = nodes;
            ViewBag.Departments = manager.GetDepartments(null, true, null);
            ViewBag.MenuItems = MenuItems;

            return View("Edit", model);
        }

        /// <summary>
        /// A user has a valid e-mail (the user name too) and exactly one of the administrator,
        /// simple, complicated and employee roles; a new user needs a password, and a password
        /// given must be repeated. The access maps are stored as JSON, "{}" when empty.
        /// </summary>
        private async Task<IActionResult> Save(EditUserModel model, TariscopeUser user, bool isNew)
        {
            // Counts how many of the four main role flags are set; Admin plus Employee gives 2 and
            // fails the check below.
            int mainRoles = new[] { model.Role_Admin, model.Role_SimpleUser, model.Role_ComplicatedUser, model.Role_Employee }.Count(x => x);
            // All checks run before the early return, so every error shows on the form at once.
            if (!IsValidEmail(model.Mail))
                ModelState.AddModelError(nameof(model.Mail), Resource.IncorrectEmail);
            if (mainRoles == 0)
                ModelState.AddModelError(string.Empty, Resource.UserMastHaveRole);
            if (mainRoles > 1)
                ModelState.AddModelError(string.Empty, Resource.UserTwoRolesAtSameTime);
            if (isNew && string.IsNullOrEmpty(model.NewPassword))
                ModelState.AddModelError(nameof(model.NewPassword), Resource.EmptyPasswordValidation);
            // Null and empty are treated alike, so on edit two blank fields pass and the password
            // stays unchanged.
            if ((model.NewPassword ?? "") != (model.NewPasswordCompare ?? ""))
                ModelState.AddModelError(nameof(model.NewPasswordCompare), Resource.PasswordsDontMatch);
            if (!ModelState.IsValid)
                return EditView(model);

            user.Name = model.Name;
            // The trimmed e-mail also becomes the user name; IsValidEmail compares against the
            // trimmed text, so surrounding spaces pass validation.
            user.Email = user.UserName = model.Mail.Trim();
            // A blank avatar in the form keeps the user's current one.
            if (!string.IsNullOrEmpty(model.AvatarBase64))
                user.AvatarBase64 = model.AvatarBase64;
            user.AllowAllDevices = model.AllowAllDevices;
            user.AllowAllDepartments = model.AllowAllDepartments;
            user.AllowAllNodes = model.AllowAllNodes;
            // Null maps are stored as "{}".
            user.AllowedDevices = JsonConvert.SerializeObject(model.AllowedDevices ?? new Dictionary<int, bool>());
            user.AllowedDepartments = JsonConvert.SerializeObject(model.AllowedDepartments ?? new Dictionary<int, bool>());
            user.AllowedNodes = JsonConvert.SerializeObject(model.AllowedNodes ?? new Dictionary<int, bool>());
            user.DenyMenuItems = JsonConvert.SerializeObject(model.DenyMenuItems ?? new Dictionary<string, bool>());

            var result = isNew ? await userManager.CreateAsync(user, model.NewPassword) : await userManager.UpdateAsync(user);
            // On edit a new password is set through a reset token, so the old one is not needed;
            // this happens only after the update succeeded.
            if (result.Succeeded && !isNew && !string.IsNullOrEmpty(model.NewPassword))
            {
                result = await userManager.ResetPasswordAsync(user, await userManager.GeneratePasswordResetTokenAsync(user), model.NewPassword);
            }
            if (result.Succeeded)
            {
                // Roles are brought into line by difference: with current {admin, report} and
                // wanted {simple, report}, admin is removed and simple added; any held role not in
                // the wanted list is removed, including roles outside RoleFlags.
                var roles = await userManager.GetRolesAsync(user);
                var wanted = RoleFlags.Where(x => (bool)typeof(EditUserModel).GetProperty(x.Value).GetValue(model)).Select(x => x.Key).ToList();
                result = await userManager.RemoveFromRolesAsync(user, roles.Except(wanted));
                if (result.Succeeded)
                    result = await userManager.AddToRolesAsync(user, wanted.Except(roles));
            }
            if (!result.Succeeded)
            {
                // Whichever step failed last supplies the errors shown on the redisplayed form.
                foreach (var error in result.Errors)
                    ModelState.AddModelError(string.Empty, error.Description);
                return EditView(model);
            }

            LogHelper.WriteStatus(User, this, $"User {user.Email} {(isNew ? "created" : "updated")}.");
            return RedirectToAction(nameof(Users));
        }

        /// <summary>
        /// Public and static so other controllers can call it; NonAction keeps it from being
        /// routed.
        /// </summary>
        [NonAction]
        public static bool IsValidEmail(string Email)
        {
            if (string.IsNullOrWhiteSpace(Email))
            {
                return false;
            }
            try
            {
                return new MailAddress(Email).Address == Email.Trim();
            }
            catch (FormatException)
            {
                return false;
            }
        }
    }
}
