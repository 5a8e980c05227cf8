/*
 * Keeps one Tariscope component process alive as a Windows service. A one-shot timer fires as soon
 * as the service starts, and then every 30 seconds it checks whether the child process is running
 * and starts it if it is not. The component type picks the executable, working directory and
 * arguments through three parallel switches, which must stay in step. TimerLock and Stopping keep
 * timer ticks from overlapping OnStop, which disables the timer and then kills the matching child
 * processes.
 */
namespace QuataRo.Tariscope.WebAdministration.Kestrel
{
    using QuataRo.Tariscope.WebAdministration.Kestrel.Extensions;
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.ServiceProcess;
    using System.Threading;

    public partial class TariscopeKestrel : ServiceBase
    {
        private const int REQUEST_INTERVAL = 30;
        private Timer Timer;
        private readonly object TimerLock = new object();
        /// <summary>
        /// Set under TimerLock, so a tick that gets the lock after OnStop returns without starting
        /// a child or touching the disposed timer.
        /// </summary>
        private bool Stopping;

        public string Type { get; private set; }
        public string Name { get; private set; }
        /// <summary>
        /// Stays empty until this instance has started a child, so IsRunning returns false and Kill
        /// does nothing before then.
        /// </summary>
        public string ProcessName { get; private set; }
        public string WorkingDirectory { get; private set; }

        public TariscopeKestrel(string Type, string Name)
        {
            InitializeComponent();
            this.Type = Type;
            this.Name = Name;
            this.WorkingDirectory = GetWorkingDirectory();
        }

        protected override void OnStart(string[] args)
        {
            lock (TimerLock)
                Stopping = false;
            Timer = new Timer(new TimerCallback(TimerElapsed));
            // A due time of 0 runs the first check at once, and an Infinite period makes each tick
            // one-shot until TimerElapsed rearms it.
            Timer.Change(REQUEST_INTERVAL * 0, Timeout.Infinite);
        }

        protected override void OnStop()
        {
            lock (TimerLock)
            {
                Stopping = true;
                Timer.Change(Timeout.Infinite, Timeout.Infinite);
                Timer.Dispose();
            }
            Kill();
        }

        private string GetRunFile()
        {
            switch (Type)
            {
                case "Main":
                    return @"QuataRo.Tariscope.WebAdministration.exe";
                case "Observer":
                    return @"Tariscope.Observer.exe";
                case "Reporter":
                    return @"Tariscope.Reporter.exe";
                case "Scheduler":
                    return @"Tariscope.Scheduler.exe";
                case "AI":
                    return @"Tariscope.AI.exe";
                case "Hotels":
                    return @"Tariscope.HotelSystems.exe";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Only Observer and AI take an argument, built from Name; for example, Observer with Name
        /// A gives /name=A.
        /// </summary>
        private string GetArguments()
        {
            switch (Type)
            {
                case "Observer":
                    return @"/name=" + Name;
                case "AI":
                    return @"/type=" + Name;
                default:
                    return string.Empty;
            }
        }

        private string GetWorkingDirectory()
        {
            switch (Type)
            {
                case "Main":
                    return AppDomain.CurrentDomain.BaseDirectory;
                case "Observer":
                case "Reporter":
                case "Scheduler":
                case "AI":
                case "Hotels":
                    return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microservices");
                default:
                    return string.Empty;
            }
        }

        private void RunProcess()
        {
            Directory.SetCurrentDirectory(WorkingDirectory);
            var commanLine = GetArguments();
            using (var process = new Process())
            {
                process.StartInfo.FileName = GetRunFile();
                process.StartInfo.Verb = "runas";
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.WorkingDirectory = WorkingDirectory;
                if (!string.IsNullOrWhiteSpace(commanLine))
                {
                    process.StartInfo.Arguments = commanLine;
                }
                process.Start();
                // Stored so that later checks can find the child by name; disposing the Process
                // object here does not stop the child.
                ProcessName = process.ProcessName;
            }
        }

        private bool IsRunning()
        {
            if (!string.IsNullOrWhiteSpace(ProcessName))
            {
                var commanLine = GetArguments();
                // With no arguments, any process with this name counts as running; with arguments,
                // only a process whose command line matches exactly counts.
                if (string.IsNullOrWhiteSpace(commanLine))
                {
                    var processInfos = Process.GetProcessesByName(ProcessName);
                    if (processInfos.Length > 0)
                        return true;
                }
                else
                    foreach (var processInfo in Process.GetProcessesByName(ProcessName))
                    {
                        // The expected form is the quoted file name, a space, then the arguments,
                        // e.g. "Tariscope.Observer.exe" /name=A, so Observer instances with
                        // different names are told apart.
                        if (processInfo.GetCommandLine() == @"""" + GetRunFile() + @""" " + commanLine)
                            return true;
                    }
            }

            return false;
        }

        private void Kill()
        {
            if (!string.IsNullOrWhiteSpace(ProcessName))
            {
                var commanLine = GetArguments();
                foreach (var processInfo in Process.GetProcessesByName(ProcessName))
                {
                    // Uses the same matching rule as IsRunning: with no arguments, every process
                    // with that name is killed.
                    if (string.IsNullOrWhiteSpace(commanLine))
                    {
                        processInfo.Kill();
                    }
                    else if (processInfo.GetCommandLine() == @"""" + GetRunFile() + @""" " + commanLine)
                    {
                        processInfo.Kill();
                    }
                }
            }
        }

        private void TimerElapsed(object state)
        {
            lock (TimerLock)
            {
                if (Stopping)
                    return;

                // The timer is disarmed during the check so that a slow start cannot overlap the
                // next tick, then rearmed for 30 × 1000 = 30000 ms.
                Timer.Change(Timeout.Infinite, Timeout.Infinite);

                if (!IsRunning())
                    RunProcess();

                Timer.Change(REQUEST_INTERVAL * 1000, Timeout.Infinite);
            }
        }

        /// <summary>
        /// These call the protected service handlers directly, outside the service control manager.
        /// </summary>
        internal void StartDebug(string[] args)
        {
            OnStart(args);
        }

        internal void StopDebug()
        {
            OnStop();
        }
    }
}
