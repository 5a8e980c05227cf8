/*
 * Compiles C# script source in memory with Roslyn and runs it against the host. Init emits a debug
 * DLL and loads it, or logs diagnostics and returns null. InitializeScriptFromAssembly must then
 * create the script instance, because ProcessFromFile calls Main on it. The host's ItemAdded
 * events are re-raised with this object as the sender.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.Emit;
using QuataRo.Tariscope.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Loader;

public enum CompilerType
{
    VB,
    CS
}

public class Scripting
{
    private IScript _currentScript;

    private readonly IScriptHost _host;

    public event EventHandler<ItemAddedEventArgs> ItemAdded;

    private readonly IScriptDatabaseHelper _hostDatabaseHelper;

    public Scripting(IScriptHost host, IScriptDatabaseHelper dbHelper)
    {
        _host = host;
        _host.ItemAdded += _scriptHost_ItemAdded;
        _hostDatabaseHelper = dbHelper;
    }

    public Assembly Init(string scriptSource)
    {
        var syntaxTree = CSharpSyntaxTree.ParseText(scriptSource);


        List<MetadataReference> references = new List<MetadataReference>();
         
        Logger.Debug("Load assemblies:");
        // Every loaded non-dynamic assembly becomes a reference, so scripts can use any type the
        // host already has loaded.
        var loadedAssemblies = AppDomain.CurrentDomain.GetAssemblies();
        foreach (Assembly a in loadedAssemblies)
        {
            try
            {
                // Dynamic assemblies have no file location and are skipped; any other assembly
                // that fails is logged and left out, and compilation still proceeds.
                if (!a.IsDynamic)
                {
                    Logger.Debug(a.FullName);
                    references.Add(MetadataReference.CreateFromFile(a.Location));
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Unable to add reference: " + a.FullName + ", message: " + ex.Message);                    
            }
        }        

        // A random name serves as the assembly name, and with overflow checks off, integer
        // overflow in scripts wraps instead of throwing.
        CSharpCompilation compilation = CSharpCompilation.Create(Path.GetRandomFileName(), new[] { syntaxTree }, references, new CSharpCompilationOptions(OutputKind.DynamicallyLinkedLibrary)
                                                                                                                    .WithOverflowChecks(false)
                                                                                                                    .WithOptimizationLevel(OptimizationLevel.Debug));
        EmitResult emitResult;

        using (var ms = new MemoryStream())
        {
            emitResult = compilation.Emit(ms);

            if (!emitResult.Success)
            {
                // Only errors and warnings promoted to errors are logged.
                var failures = emitResult.Diagnostics.Where(diagnostic => diagnostic.IsWarningAsError || diagnostic.Severity == DiagnosticSeverity.Error);
                Logger.CriticalError("Import script compilation error:");
                foreach (var diagnostic in failures)
                {
                    Logger.Error(diagnostic.Id + ": " + diagnostic.GetMessage());
                }
            }
            else
            {
                Logger.CriticalError("Import script compilation successful!");

                // Rewinds the stream so that loading reads the emitted image from its start.
                ms.Seek(0, SeekOrigin.Begin);                    

                return AssemblyLoadContext.Default.LoadFromStream(ms);
            }
        }
        

        return null;
    }

    public void InitializeScriptFromAssembly(Assembly scriptAssembly)
    {
        // If no type implements IScript, FindInterface returns null and the Init call below
        // throws.
        _currentScript = (IScript)FindInterface(scriptAssembly, "IScript");
        _currentScript.Init(_host, _hostDatabaseHelper);
    }

    private static object FindInterface(Assembly DLL, string interfaceName)
    {
        foreach (Type t in DLL.GetTypes())
        {
            // Matches the interface by name, ignoring case, and creates the first matching type in
            // GetTypes order, which needs a public parameterless constructor.
            if (t.GetInterface(interfaceName, true) != null)
            {
                return DLL.CreateInstance(t.FullName); //Finds the type you want
            }
        }

        return null;
    }

    private void _scriptHost_ItemAdded(object sender, ItemAddedEventArgs e)
    {
        ItemAdded?.Invoke(this, e);
    }

    public void ProcessFromFile(string fileName)
    {
        _currentScript.Main(fileName);
    }

    public bool Terminate()
    {
        return true;
    }
}
