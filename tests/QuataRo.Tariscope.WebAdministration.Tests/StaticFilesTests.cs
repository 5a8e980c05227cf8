using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    public class StaticFilesTests
    {
        // A script or style path in a view's markup: "~/js/…", "/lib/…", "~/css/…", up to its query.
        private static readonly Regex Link = new Regex(@"(?<=[""=])~?/((?:lib|js|css)/[\w./-]+?\.(?:js|css))(?=[?""\\])");

        [Fact]
        public void EveryScriptAndStyleThatAViewLinks_IsInTheBuildOutput()
        {
            string root = AppContext.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "QuataRo.slnx"))) root = Path.GetDirectoryName(root);

            // The server's views: 019's compiled views and their markup, 047's plain views, layouts and tag helpers.
            var links = new[] { "019_AspNetCoreGeneratedDocument", "047_QuataRoTariscopeWebAdministratio", "048_QuataRoTariscopeWebAdministratio", "025_QuataRoTariscopeWebAdministratio" }
                .SelectMany(part => Directory.EnumerateFiles(Path.Combine(root, part, "src"), "*.*", SearchOption.AllDirectories))
                .Where(f => (f.EndsWith(".cs") || f.EndsWith(".cshtml")) && !f.Contains("/bin/") && !f.Contains("/obj/"))
                .SelectMany(f => Link.Matches(File.ReadAllText(f)).Select(m => m.Groups[1].Value))
                .Distinct().ToList();

            Assert.Contains("js/background.js", links);
            Assert.Contains("lib/select2/js/select2.min.js", links);
            Assert.Contains("css/DestinationImportWizard.css", links);
            Assert.Empty(links.Where(l => !File.Exists(Path.Combine(AppContext.BaseDirectory, "wwwroot", l))));
        }
    }
}
