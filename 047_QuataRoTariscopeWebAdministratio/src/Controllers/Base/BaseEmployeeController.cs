/*
 * Base for employee pages: requires an authenticated user and runs the license and
 * EmployeeOnlyFilter filters.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Filters;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Base
{
    [Authorize]
    [TypeFilter(typeof(LicenseFilter))]
    [ServiceFilter(typeof(EmployeeOnlyFilter))]
    public class BaseEmployeeController : TariscopeController
    {
    }
}
