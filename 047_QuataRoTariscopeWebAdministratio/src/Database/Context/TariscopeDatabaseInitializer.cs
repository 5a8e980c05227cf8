/*
 * Prepares a context for use in two phases. First it stops with NotSupportedDatabaseException
 * unless the Settings row "Version" parses to an integer of at least SUPPORTED_DB_VERSION. It then
 * inserts default rows for the four lockout settings and runs EnsureCreated or Migrate. Second,
 * inside a new DI scope, it makes sure eleven Identity roles and a default administrator exist.
 * Rows, roles and the user are looked up first and only missing ones are added, so repeated runs
 * change nothing except the administrator's restriction reset.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Identity;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Database.Context
{
    public class TariscopeDatabaseInitializer
    {
        //Поддерживаемая версия этапи
        private const int SUPPORTED_DB_VERSION = 206;

        /// <summary>
        /// These are the role names stored in Identity. Changing a value here does not rename a
        /// role that already exists. ManagementOnlyFilter checks the literal "employee" rather than
        /// EMPLOYEE_ROLE.
        /// </summary>
        public const string ADMIN_ROLE = "admin";
        public const string SIMPLE_USER_ROLE = "onlyread";
        public const string COMP_USER_ROLE = "canedit";
        public const string EMPLOYEE_ROLE = "employee";
        public const string DB_ADMIN_ROLE = "db_admin";
        public const string DB_USER_ROLE = "db_onlyread";
        public const string REPORT_USER_ROLE = "reportmanager";
        public const string ISSUE_USER_ROLE = "issuemanager";
        public const string OBSERVER_USER_ROLE = "observermanager";
        public const string DASHBOARD_USER_ROLE = "dashboardowner";
        public const string AI_USER_ROLE = "aiaccess";

        /// <summary>
        /// InitializeDatabase does not create the combined names or ANY_USER as roles; it creates
        /// only the eleven single-role names above.
        /// </summary>
        public const string ADMIN_DB_ADMIN_DB_USER_ROLES = "admindbuser";
        public const string ADMIN_DB_ADMIN_ROLSE = "admindb";
        public const string ADMIN_COMP_USER_ROLSE = "adminandcomp";
        public const string ADMIN_REPORT_USER_ROLSE = "adminandreport";
        public const string ADMIN_ISSUE_USER_ROLSE = "adminandissue";
        public const string ADMIN_OBSERVER_USER_ROLSE = "adminandobservers";
        public const string ADMIN_DASHBOARD_USER_ROLSE = "adminanddashboard";
        public const string ADMIN_AI_USER_ROLSE = "adminandai";

        public const string ANY_USER = "anyuser";

        public const string DEFAULT_ADMIN_EMAIL = "webadmin@portal.example";

        /// <summary>
        /// These are keys of Settings rows. The four lockout keys are seeded with defaults when
        /// absent, and existing values are never overwritten.
        /// </summary>
        public const string SETTINGS_KEY_LOGIN_ATTEMPTS = "WebAdmin_LockoutCount";
        public const string SETTINGS_KEY_LOCKOUT_MINUTES = "WebAdmin_LockoutMinutes";
        public const string SETTINGS_KEY_SEND_EMAIL = "WebAdmin_LockoutSendEmail";
        public const string SETTINGS_KEY_ADMIN_EMAIL = "WebAdmin_LockoutAdminEmail";

        public const string SETTINGS_TEMP_FOLDER = "WebAdmin_TempFolder";
        public const string SETTINGS_INSTANCE_NAME = "WebAdmin_InstanceName";
        /// <summary>
        /// The Value of this row must parse as an integer of at least SUPPORTED_DB_VERSION.
        /// </summary>
        public const string SETTINGS_DB_VERSION = "Version";

        //Инициализируем наше подключение context
        //1. Проверяем версию структуры базы из таблицы настроек, если она не поддерживается, то прокидываем эксепшен и указываем на проблемы
        //2. Проверяем наличие пользователя администратора, если его нет, то создаем, если он есть, то сбрасываем его ограничения.
        public static void InitializeDatabase(IApplicationBuilder app, TariscopeDatabaseContext db)
        {
            //Получаем информацию таблицы Settings
            if (int.TryParse(db.Settings.Find(SETTINGS_DB_VERSION)?.Value, out int dbVersion))
            {
                global::Logger.Status($"Database version: {dbVersion}");
                // There is no upper bound, so only older structures fail: a Version of "205"
                // throws, while "206" or "300" pass.
                if (dbVersion < SUPPORTED_DB_VERSION)
                {
                    throw new NotSupportedDatabaseException($"Database structure is not supported. Update it to {SUPPORTED_DB_VERSION} version");
                }
            }
            else {
                // Reached when the row is missing (Find returns null, so ?.Value is null and
                // TryParse fails) or when its value is not an integer, such as "2.06".
                throw new NotSupportedDatabaseException("Unable to get the database structure version.");
            }
            // Find looks up by the [Key] primary key and checks tracked entities before querying,
            // so each Add below happens only for a key that is truly absent.
            var lockOutKey = db.Settings.Find(SETTINGS_KEY_LOGIN_ATTEMPTS);
            if (lockOutKey == null) {
                db.Settings.Add(new TariscopeDatabaseSettings
                {
                    Key = SETTINGS_KEY_LOGIN_ATTEMPTS,
                    Description = "Login attempts",
                    Value = "3"
                });
            }
            var minutesKey = db.Settings.Find(SETTINGS_KEY_LOCKOUT_MINUTES);
            if (minutesKey == null)
            {
                db.Settings.Add(new TariscopeDatabaseSettings
                {
                    Key = SETTINGS_KEY_LOCKOUT_MINUTES,
                    Description = "Lockout minutes",
                    Value = "5"
                });
            }
            var sendEmailKey = db.Settings.Find(SETTINGS_KEY_SEND_EMAIL);
            if (sendEmailKey == null)
            {
                db.Settings.Add(new TariscopeDatabaseSettings
                {
                    Key = SETTINGS_KEY_SEND_EMAIL,
                    Description = "Send email when any user was blocked",
                    Value = "false"
                });
            }
            var adminEmailKey = db.Settings.Find(SETTINGS_KEY_ADMIN_EMAIL);
            if (adminEmailKey == null)
            {
                db.Settings.Add(new TariscopeDatabaseSettings
                {
                    Key = SETTINGS_KEY_ADMIN_EMAIL,
                    Description = "Administrator email",
                    Value = ""
                });
            }
            // One SaveChanges writes all the Adds. When every key already exists, nothing is
            // saved.
            if (lockOutKey == null || minutesKey == null || sendEmailKey == null || adminEmailKey == null)
            {
                db.SaveChanges();
            }
            //Начнем миграцию
            try
            {
                // EnsureCreated returns true only when it has just created the database. For an
                // existing database, Migrate applies pending migrations instead. The Settings
                // table has already been read and written above, so it must exist before this
                // point. Any exception from either call is ignored, and role setup continues.
                var result = db.Database.EnsureCreated();
                if (!result)
                {
                    db.Database.Migrate();
                }
            }
            catch { }//База определенно создана
            var services = app.ApplicationServices;
            // The roles and users are set up in a separate scope because UserManager and
            // RoleManager are scoped services, while app.ApplicationServices is the root provider.
            // The finally block disposes the scope even when a call throws.
            var serviceScope = services.CreateScope();
            try
            {
                var userManager = serviceScope.ServiceProvider.GetRequiredService<UserManager<TariscopeUser>>();
                var roleManager = serviceScope.ServiceProvider.GetRequiredService<RoleManager<IdentityRole>>();

                // Each role is looked up by name and created only if absent. The async Identity
                // calls are blocked on with GetAwaiter().GetResult() because this method is
                // synchronous.
                var r1 = roleManager.FindByNameAsync(ADMIN_ROLE).GetAwaiter().GetResult();
                if (r1 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(ADMIN_ROLE)).GetAwaiter().GetResult();
                }
                var r2 = roleManager.FindByNameAsync(EMPLOYEE_ROLE).GetAwaiter().GetResult();
                if (r2 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(EMPLOYEE_ROLE)).GetAwaiter().GetResult();
                }

                var r3 = roleManager.FindByNameAsync(SIMPLE_USER_ROLE).GetAwaiter().GetResult();
                if (r3 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(SIMPLE_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r9 = roleManager.FindByNameAsync(COMP_USER_ROLE).GetAwaiter().GetResult();
                if (r9 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(COMP_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r10 = roleManager.FindByNameAsync(DB_ADMIN_ROLE).GetAwaiter().GetResult();
                if (r10 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(DB_ADMIN_ROLE)).GetAwaiter().GetResult();
                }
                var r11 = roleManager.FindByNameAsync(DB_USER_ROLE).GetAwaiter().GetResult();
                if (r11 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(DB_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r12 = roleManager.FindByNameAsync(REPORT_USER_ROLE).GetAwaiter().GetResult();
                if (r12 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(REPORT_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r13 = roleManager.FindByNameAsync(ISSUE_USER_ROLE).GetAwaiter().GetResult();
                if (r13 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(ISSUE_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r14 = roleManager.FindByNameAsync(OBSERVER_USER_ROLE).GetAwaiter().GetResult();
                if (r14 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(OBSERVER_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r15 = roleManager.FindByNameAsync(DASHBOARD_USER_ROLE).GetAwaiter().GetResult();
                if (r15 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(DASHBOARD_USER_ROLE)).GetAwaiter().GetResult();
                }
                var r16 = roleManager.FindByNameAsync(AI_USER_ROLE).GetAwaiter().GetResult();
                if (r16 == null)
                {
                    roleManager.CreateAsync(new IdentityRole(AI_USER_ROLE)).GetAwaiter().GetResult();
                }
                //Задаем имя и пароль администратора
                string adminEmail = DEFAULT_ADMIN_EMAIL;
                string adminPassword = "111111";
                string adminName = Resource.AdminName;
                //Добавляем его с правами администратора
                var admin = userManager.FindByEmailAsync(adminEmail).GetAwaiter().GetResult();
                // The administrator is found by email. A new account starts with AllowAllDevices
                // and AllowAllDepartments false and every restriction string set to the empty JSON
                // object "{}".
                if (admin == null)
                {
                    admin = new TariscopeUser
                    {
                        Email = adminEmail,
                        Name = adminName,
                        UserName = adminEmail,
                        AvatarBase64 = Resource.UserDefaultAvatarBase64,
                        AllowAllDepartments = false,
                        AllowAllDevices = false,
                        AllowedDepartments = "{}",
                        AllowedDevices = "{}",
                        DenyMenuItems = "{}",
                        AllowedNodes = "{}"
                    };
                    var result = userManager.CreateAsync(admin, adminPassword).GetAwaiter().GetResult();
                    // If Identity rejects the creation, no role is added and no exception is
                    // raised. The next run tries again, because the user still does not exist.
                    if (result.Succeeded)
                    {
                        userManager.AddToRoleAsync(admin, ADMIN_ROLE).GetAwaiter().GetResult();
                    }
                }
                else
                {                    
                    // An existing administrator keeps its name, password, roles and AllowAll
                    // flags. Only the four restriction strings are reset to "{}" and saved, so
                    // changes to them do not survive another run of this method.
                    admin.AllowedDepartments = "{}";
                    admin.AllowedDevices = "{}";
                    admin.DenyMenuItems = "{}";
                    admin.AllowedNodes = "{}";                    
                    userManager.UpdateAsync(admin).GetAwaiter().GetResult();
                }                
            }
            finally
            {
                serviceScope.Dispose();
            }
        }
    }
}
