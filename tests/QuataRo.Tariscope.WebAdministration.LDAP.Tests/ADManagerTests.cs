using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.LDAP.Managers;
using QuataRo.Tariscope.WebAdministration.LDAP.Models;
using Xunit;

public class ADManagerTests
{
    [Fact]
    public void GetRootEntries_TakesTheFirstNamePartOfEachStoredContainerPath()
    {
        var model = new LDAPModel();
        model.profile.LDAPServerName = "dc1";
        model.profile.RootEntries = new List<string> { "LDAP://dc1/OU=Sales,DC=corp,DC=local", "LDAP://dc1/CN=Users,DC=corp,DC=local" };

        Assert.Equal(new[] { "OU=Sales", "CN=Users" }, new ADManager().GetRootEntries(model));
    }
}
