/*
 * Action filter that keeps non-admin users out of controllers they have hidden in their menu
 * settings. The user's DenyMenuItems JSON maps menu ids to flags. Each id flagged true becomes a
 * controller name through ConvertMenuIDToControllerName. If the current controller, normalized by
 * ConvertControllerName, is in that list, the request is redirected to /Account/AccessDenied.
 * Users not found, admins and users with no settings go straight to the action.
 */
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class AccessMenuItems : System.Attribute, IAsyncActionFilter
  {
    private readonly UserManager<TariscopeUser> userManager;
    public AccessMenuItems(UserManager<TariscopeUser> userManager) => this.userManager = userManager;


    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      var request = context.HttpContext.Request;                                            
      string controllerName = ConvertControllerName(context.RouteData.Values["controller"].ToString());

      try
      {
        var User = await userManager.GetUserAsync(context.HttpContext.User);

        // Because of the short-circuit order, IsInRoleAsync is never called with a null user.
        if (User == null || await userManager.IsInRoleAsync(User, "admin") || string.IsNullOrEmpty(User.DenyMenuItems))
        {
          await next();
          return;
        }

        // Example: {"deny_Sql":true,"deny_Log":false} yields DeniedTabs ["SQLPanel"], so requests
        // to SQLPanel are redirected and requests to Logger pass. A JSON null literal deserializes
        // to null and is replaced by an empty map.
        var TabsToDeny = JsonConvert.DeserializeObject<Dictionary<string, bool>>(User.DenyMenuItems) ?? new Dictionary<string, bool>();
        List<string> DeniedTabs = new List<string>();

        foreach (var pair in TabsToDeny)
        {
          if (pair.Value)
          {
            DeniedTabs.Add(ConvertMenuIDToControllerName(pair.Key));
          }
        }

        // Unknown menu ids add an empty string to the list, which does not match a named
        // controller.
        if (DeniedTabs.Contains(controllerName))
        {
          context.Result = new RedirectResult(request.Scheme + "://" + request.Host.ToString() + "/Account/AccessDenied");
          return;
        }

        await next();

        return;
      }
      catch (OperationCanceledException)
      {
        await next();
        return;
      }
      catch (Exception ex)
      {
        Logger.Exception(ex);
        context.Result = new RedirectResult(request.Scheme + "://" + request.Host.ToString() + "/Account/AccessDenied");
        return;
      }
    }

    /// <summary>
    /// Maps ProviderViews and CallTracin to TariscopeViews, so the single deny_ViewConfig flag also
    /// covers those two controllers.
    /// </summary>
    private string ConvertControllerName(string Original)
    {
      if (Original == "ProviderViews" || Original == "CallTracin")
      {
        return "TariscopeViews";
      }
      else
      {
        return Original;
      }
    }

    /// <summary>
    /// Translates a menu id from the deny settings into the controller it guards. Any id not listed
    /// returns an empty string.
    /// </summary>
    private string ConvertMenuIDToControllerName(string id)
    {
      switch (id)
      {
        case "deny_RObs":
          return "ObserversRemote";
        case "deny_LCalls":
          return "ObserversLastCalls";
        case "deny_Sql":
          return "SQLPanel";
        case "deny_Log":
          return "Logger";
        case "deny_Netflow":
          return "Netflow";
        case "deny_Devc":
          return "Devices";
        case "deny_Subs":
          return "Subscribers";
        case "deny_RSubs":
          return "RestrictedSubscribers";
        case "deny_CustomerServicesBdls":
          return "CustomerServicesBundles";
        case "deny_CallsImpr":
          return "ImportCalls";
        case "deny_CallsTrans":
          return "CallsTransfer";
        case "deny_SvcRate":
          return "ServiceRate";
        case "deny_AccSum":
          return "AccountSummary";
        case "deny_Categories":
          return "Categories";
        case "deny_Nodes":
          return "CommunicationNodes";
        case "deny_HotelSystem":
          return "HotelSystem";
        case "deny_ViewConfig":
          return "TariscopeViews";
        case "deny_GeneralReports":
          return "Reporting";
        case "deny_Services":
          return "Observers";
        case "deny_TariscopeTasks":
          return "TariscopeTasks";
        case "deny_ProvidersAndRates":
          return "Providers";
        case "deny_RatePlanes":
          return "RatePlanes";
        case "deny_CustomerServices":
          return "CustomerServices";
        case "deny_Tax":
          return "Tax";
        case "deny_CurrencyRates":
          return "CurrencyRates";
        case "deny_SysVarTitle":
          return "SystemVariables";
        case "deny_NotificationAndMailingTitle":
          return "NotificationsAndMailing";
        case "deny_DicTitle":
          return "Dictionary";
        case "deny_Payments":
          return "Payment";
        case "deny_License":
          return "License";
        default:
          return string.Empty;
      }
    }

  }
}
