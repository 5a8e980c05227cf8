/*
 * Loads an observer script from a C# source file and compiles it in memory with Roslyn. The
 * references are the assemblies beside the executable plus those already loaded. It then creates
 * the first type implementing IScript. Init must succeed before ReceiveData or Terminate, since
 * both use the LanguageExtender created there, which the script receives as its host. Received
 * data blocks go to that extender, and Terminate runs its close handling and reports whether a
 * handler cancelled.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Interfaces;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Loader;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Observer.Controllers
{
    class ScriptController
    {
        public IScript CurrentScript;
        LanguageExtender _languageExtender;

        private readonly ObserverService ObserverInstance;

        public ScriptController(ObserverService ObserverInstance)
        {
            this.ObserverInstance = ObserverInstance;
        }
        /// <summary>
        /// Returns false when compilation fails or when creating or initialising the script throws.
        /// Exceptions from File.ReadAllText, such as for a missing file, are not caught here and
        /// reach the caller.
        /// </summary>
        public bool Init(string ScriptPath)
        {
            var source = File.ReadAllText(ScriptPath);

            var compiledScript = CompileScript(source);

            if (compiledScript != null)
            {
                try
                {
                    // If no type implements IScript, FindInterface returns null and the Init call
                    // below throws, which the catch turns into false.
                    CurrentScript = (IScript)FindInterface(compiledScript, nameof(IScript));

                    _languageExtender = new LanguageExtender(ObserverInstance);
                    CurrentScript.Init(_languageExtender);

                    return true;
                }
                catch (Exception e)
                {
                    Logger.CriticalError("Unable to run script: " + e.Message);
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the cancel flag as the close handlers left it. An exception from them is logged,
        /// and the flag keeps its last value. The 500 ms pause runs in every case before returning.
        /// </summary>
        public bool Terminate()
        {
            bool cancel = false;
            try
            {
                _languageExtender.OnClose(ref cancel);
            }
            catch (Exception Ex)
            {
                Logger.Exception(Ex);
            }

            Thread.Sleep(500);

            return cancel;
        }

        internal void ReceiveData(byte[] buf)
        {
            Logger.Debug($"Script received {buf.Length} bytes from datasource");
            _languageExtender.AddReceivedDataBlock(buf);
        }

        /// <summary>
        /// Matches by interface name with case ignored, not by type identity, and instantiates the
        /// first match in GetTypes order. CreateInstance needs a public parameterless constructor
        /// on that type.
        /// </summary>
        static object FindInterface(Assembly DLL, string InterfaceName)
        {
            foreach (Type type in DLL.GetTypes())
            {
                if (type.GetInterface(InterfaceName, true) != null)
                {
                    return DLL.CreateInstance(type.FullName);
                }
            }

            return null;
        }

        static Assembly CompileScript(string Source)
        {
            SyntaxTree programSyntaxTree = CSharpSyntaxTree.ParseText(Source);

            // A random name keeps each compiled script assembly distinct when scripts are compiled
            // more than once in a process.
            string assemblyName = Path.GetRandomFileName();

            List<MetadataReference> metadataReferences = new List<MetadataReference>();

            Logger.Debug("Load assemblies:");
            string path = Assembly.GetExecutingAssembly().Location;
            string[] dll = Directory.GetFiles(Path.GetDirectoryName(path), "*.dll");

            List<Assembly> loadedAssemblies = new List<Assembly>();

            // DLLs that fail to load are skipped without logging.
            foreach (var item in dll)
            {
                try
                {
                    var asm = Assembly.LoadFrom(item);
                    loadedAssemblies.Add(asm);
                }
                catch
                {

                }
            }

            // Union drops assemblies already in the list, so each one is referenced once.
            loadedAssemblies = loadedAssemblies.Union(AppDomain.CurrentDomain.GetAssemblies()).ToList();

            foreach (Assembly asm in loadedAssemblies)
            {
                try
                {
                    // Dynamic assemblies have no file location to reference, so they are skipped.
                    if (!asm.IsDynamic)
                    {
                        Logger.Debug(asm.FullName);
                        metadataReferences.Add(MetadataReference.CreateFromFile(asm.Location));
                    }
                }
                catch (Exception e)
                {
                    Logger.CriticalError($"Unable to add reference: {asm.FullName}, message: {e.Message}");
                }
            }

            CSharpCompilation compilation = CSharpCompilation.Create(
                assemblyName,
                syntaxTrees: new[] { programSyntaxTree },
                references: metadataReferences,
                options: new CSharpCompilationOptions(OutputKind.DynamicallyLinkedLibrary));

            using var memoryStream = new MemoryStream();
            var result = compilation.Emit(memoryStream);

            if (!result.Success)
            {
                IEnumerable<Diagnostic> failures = result.Diagnostics.Where(diagnostic => diagnostic.IsWarningAsError || diagnostic.Severity == DiagnosticSeverity.Error);

                Logger.CriticalError("Observer script compilation error:");
                foreach (Diagnostic diagnostic in failures)
                {
                    Logger.Error($"{diagnostic.Id}: {diagnostic.GetMessage()}");
                }

                return null;
            }

            Logger.CriticalError("Observer script compilation successful!");
            // Rewinds the stream because Emit leaves its position at the end.
            memoryStream.Seek(0, SeekOrigin.Begin);
            return AssemblyLoadContext.Default.LoadFromStream(memoryStream);
        }
    }
}
