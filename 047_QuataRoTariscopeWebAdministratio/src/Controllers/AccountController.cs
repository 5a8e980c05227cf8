using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Services;
using System;
using System.Net.Mail;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Sign-in and sign-out of the administrators (Identity cookie) and of the subscribers (a
    /// token in the ABONENT_AUTH_KEY cookie, read back by AbonentsMiddleware), and the access
    /// denied and licence overflow pages. The default route leads here.
    /// </summary>
    [AllowAnonymous]
    public class AccountController : TariscopeController
    {
        private readonly SignInManager<TariscopeUser> signInManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly AbonentUsersManager abonentUsersManager;

        public AccountController(SignInManager<TariscopeUser> signInManager, UserManager<TariscopeUser> userManager, AbonentUsersManager abonentUsersManager)
        {
            this.signInManager = signInManager;
            this.userManager = userManager;
            this.abonentUsersManager = abonentUsersManager;
        }

        [HttpGet]
        public IActionResult Login(string ReturnUrl = null)
        {
            ViewBag.ReturnUrl = ReturnUrl;
            return View(new UserLoginModel());
        }

        /// <summary>
        /// An administrator's account is tried first; otherwise the subscriber with that e-mail
        /// signs in to the personal area. Any failure shows the login page again.
        /// </summary>
        [HttpPost]
        [ValidateAntiForgeryToken]
        public async Task<IActionResult> Login(UserLoginModel model, string ReturnUrl = null)
        {
            ViewBag.ReturnUrl = ReturnUrl;
            if (!ModelState.IsValid)
            {
                return View(model);
            }

            var user = await userManager.FindByEmailAsync(model.Email);
            if (user != null)
            {
                var result = await signInManager.PasswordSignInAsync(user, model.Password, model.RememberMe, lockoutOnFailure: false);
                if (result.Succeeded)
                {
                    model.Email.WriteStatus(this, "Sign In.");
                    return LocalRedirect(Url.IsLocalUrl(ReturnUrl) ? ReturnUrl : "/Home/Index");
                }
            }
            else
            {
                var abonent = await abonentUsersManager.Authenticate(model, HttpContext.Connection.RemoteIpAddress?.ToString() ?? "");
                if (abonent.IsSuccess)
                {
                    Response.Cookies.Append(AbonentUsersManager.ABONENT_AUTH_KEY, abonent.Token, new CookieOptions
                    {
                        HttpOnly = true,
                        Expires = DateTimeOffset.UtcNow.Add(abonent.ValidTime)
                    });
                    model.Email.WriteStatus(this, "Sign In to the personal area.");
                    return LocalRedirect(Url.IsLocalUrl(ReturnUrl) ? ReturnUrl : "/PersonalArea");
                }
                if (!string.IsNullOrEmpty(abonent.ADErrorMessage))
                {
                    ModelState.AddModelError(string.Empty, abonent.ADErrorMessage);
                    return View(model);
                }
            }

            ModelState.AddModelError(string.Empty, Resources.Resource.InvalidLoginAtempt);
            return View(model);
        }

        [HttpGet, HttpPost]
        public async Task<IActionResult> Logout()
        {
            await signInManager.SignOutAsync();
            Response.Cookies.Delete(AbonentUsersManager.ABONENT_AUTH_KEY);
            return RedirectToAction(nameof(Login));
        }

        [HttpGet]
        public IActionResult AccessDenied()
        {
            return View();
        }

        /// <summary>
        /// Shown when the database holds more subscribers than the licence allows.
        /// </summary>
        [HttpGet]
        public IActionResult Overflow()
        {
            return View();
        }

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
