using System.Runtime.InteropServices;
using System.Diagnostics;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// Funciones en entorno UNIX
    /// </summary>
    public static class Unix
    {
        /// <summary>
        /// Función de extensión para ejecutar comandos en terminal en OS LINUX. Para otros OS, devuelve el valor 'Unsupported OS'
        /// </summary>
        /// <param name="cmd"></param>
        /// <returns></returns>
        public static string Bash(this string cmd)
        {
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                // Only double quotes are escaped; the command still runs under bash -c, so other
                // shell syntax in cmd is interpreted.
                string escapedArgs = cmd.Replace("\"", "\\\"");

                Process process = new Process()
                {
                    StartInfo = new ProcessStartInfo
                    {
                        FileName = "/bin/bash",
                        Arguments = $"-c \"{escapedArgs}\"",
                        RedirectStandardOutput = true,                        
                        UseShellExecute = false,
                        CreateNoWindow = true,                        
                    }
                };
                process.Start();
                // Output is read fully before WaitForExit so a full pipe cannot block the child.
                // Standard error is not captured, and the exit code is ignored.
                string result = process.StandardOutput.ReadToEnd();
                process.WaitForExit();

                return result;
            }

            // Callers get this literal text instead of an exception on non-Linux systems.
            return "Unsupported OS";
        }
    }
}
