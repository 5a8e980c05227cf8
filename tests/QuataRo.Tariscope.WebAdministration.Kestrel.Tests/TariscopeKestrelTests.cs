/*
 * Checks which executable, arguments and working directory the Kestrel service picks for each
 * mode. It builds a bare TariscopeKestrel with only Type and Name set, then calls its private
 * string methods through reflection. For example, ("AI", "2") gives Tariscope.AI.exe with /type=2,
 * run from the Microservices subfolder of the base directory. Only Main runs from the base
 * directory itself, and an unknown mode gives empty strings.
 */
namespace QuataRo.Tariscope.WebAdministration.Kestrel.Tests
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using Xunit;

    public class TariscopeKestrelTests
    {
        // ServiceBase refuses to be constructed off Windows, so the service object is made bare
        // and given the two arguments its constructor would store; the mode choice is private
        // to the service and is read the way the timer reads it.
        private static TariscopeKestrel Service(string type, string name)
        {
            // GetUninitializedObject runs no constructor, so every member except Type and Name
            // keeps its default value.
            var service = (TariscopeKestrel)RuntimeHelpers.GetUninitializedObject(typeof(TariscopeKestrel));
            typeof(TariscopeKestrel).GetProperty("Type").SetValue(service, type);
            typeof(TariscopeKestrel).GetProperty("Name").SetValue(service, name);
            return service;
        }

        private static string Call(TariscopeKestrel service, string method)
        {
            // Looks up a private, parameterless instance method by name and casts its result to
            // string.
            return (string)typeof(TariscopeKestrel)
                .GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(service, null);
        }

        [Theory]
        [InlineData("Main", "", "QuataRo.Tariscope.WebAdministration.exe", "", false)]
        [InlineData("Observer", "PBX1", "Tariscope.Observer.exe", "/name=PBX1", true)]
        [InlineData("Reporter", "", "Tariscope.Reporter.exe", "", true)]
        [InlineData("Scheduler", "", "Tariscope.Scheduler.exe", "", true)]
        [InlineData("AI", "2", "Tariscope.AI.exe", "/type=2", true)]
        public void EachModeStartsItsProgram(string type, string name, string file, string arguments, bool inMicroservices)
        {
            var service = Service(type, name);

            Assert.Equal(file, Call(service, "GetRunFile"));
            Assert.Equal(arguments, Call(service, "GetArguments"));
            var expectedDirectory = inMicroservices
                ? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microservices")
                : AppDomain.CurrentDomain.BaseDirectory;
            Assert.Equal(expectedDirectory, Call(service, "GetWorkingDirectory"));
        }

        [Fact]
        public void UnknownModeStartsNothing()
        {
            var service = Service("Unknown", "x");

            // For an unknown mode only the run file and working directory are checked, and both
            // are empty.
            Assert.Equal(string.Empty, Call(service, "GetRunFile"));
            Assert.Equal(string.Empty, Call(service, "GetWorkingDirectory"));
        }
    }
}
