/*
 * Checks the status LineLimitingController.StatusAfterScript stores after a queued restrict or
 * unrestrict script. On Success the queued action takes effect. On Fail the line keeps the status
 * opposite to the one requested, covering all four result and action pairs.
 */
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Observer.Controllers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Observer.Tests
{
    public class LimitingStatusTests
    {
        [Theory]
        [InlineData(MediationActionResult.Success, RestrictStatus.QueueRestrict, RestrictStatus.Restricted)]
        [InlineData(MediationActionResult.Success, RestrictStatus.QueueUnrestrict, RestrictStatus.NotRestricted)]
        [InlineData(MediationActionResult.Fail, RestrictStatus.QueueRestrict, RestrictStatus.NotRestricted)]
        [InlineData(MediationActionResult.Fail, RestrictStatus.QueueUnrestrict, RestrictStatus.Restricted)]
        public void TheStoredStatusFollowsTheScriptsOutcome(MediationActionResult result, RestrictStatus action, RestrictStatus stored)
        {
            // For example, Fail with QueueUnrestrict stores Restricted, because the line could not
            // be released.
            Assert.Equal(stored, LineLimitingController.StatusAfterScript(result, action));
        }
    }
}
