/*
 * Samples CPU and memory use through WMI for a fixed list of service process names and, depending
 * on configuration, for the whole machine. Update first sums per-process CPU and private working
 * set in UpdateProcessInfo and converts the memory to megabytes. In advanced mode it then fills
 * RAM percentages and the CPU used by everything else; in simple mode it fills only the machine's
 * total RAM. The widget always auto-refreshes without an update animation. IsAdvance is copied so
 * the view knows which set of fields is filled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Xml.Serialization;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class ResourceUsageWidget : WidgetBase
    {
        public int CPUUsage { get; set; }
        public int RAMUsagePercent { get; set; }
        public int RAMUsageMB { get; set; }
        public int TotalCPU { get; set; }
        public int TotalRAM { get; set; }

        public bool IsAdvance { get; set; }

        /// <summary>
        /// These are process instance names as reported by the per-process performance counter
        /// class, each matched exactly in its own WMI query. A name with no running instance adds
        /// nothing to the totals.
        /// </summary>
        private readonly List<string> Processes = new List<string>()
        {
            "QuataRo.Tariscope.WebAdministration",
            "QuataRo.Tariscope.ObserverRemote.Server",
            "cmdreport",
            "cmdreportrdl",
            "tsshedulersvc",
            "tscallexportsvc",
            "observersvc",
            "tsNetFlowCollector",
            "TariscopeService",
            "tswebadmin"
        };

        public ResourceUsageWidget() : this(-1) { }

        public ResourceUsageWidget(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.ResourceUsageWidgetName;
            Title = Name;
            Description = Resources.Resource.ResourceUsageWidgetDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            IsAlwaysAutoRefresh = true;
            HasUpdateAnimation = false;
            Configuration = new ResourceUsageWidgetConfiguration();
        }

        public override string GetUID()
        {
            return "{AFA3A54A-A2FC-4351-9699-7A246016372F}";
        }

        public override void Update()
        {
            // Get Configuration
            var Configuration = base.Configuration as ResourceUsageWidgetConfiguration;

            UpdateProcessInfo();
            // WorkingSetPrivate is in bytes, so this converts the sum to MB with truncation:
            // 157286400 bytes become 150.
            RAMUsageMB = RAMUsageMB / 1024 / 1024;

            if(Configuration.IsAdvance)
            {
                UpdateRAMPercentage();
                // In advanced mode TotalCPU means machine-wide CPU minus the listed processes'
                // share; for example, 40 total and 12 for the services gives 28.
                TotalCPU = GetTotalCPUUsage() - CPUUsage;
            }
            else
            {
                // In simple mode TotalRAM holds the installed memory in MB rather than a
                // percentage.
                TotalRAM = GetAllRAMMB();
            }

            IsAdvance = Configuration.IsAdvance;
        }

        /// <summary>
        /// In advanced mode TotalRAM becomes the percentage used by everything except the listed
        /// processes. With 16384 MB total, 8192 MB free and 1024 MB used by the services, it is
        /// (16384 - 8192 - 1024) * 100 / 16384 = 43, and RAMUsagePercent is 1024 * 100 / 16384 = 6.
        /// </summary>
        private void UpdateRAMPercentage()
        {
            Tuple<int, int> TotalRAM = GetTotalRAMMB();
            this.TotalRAM = (((TotalRAM.Item1) - (TotalRAM.Item2) - RAMUsageMB) * 100) / TotalRAM.Item1; 
            RAMUsagePercent = (RAMUsageMB * 100) / TotalRAM.Item1;
        }
        
        /// <summary>
        /// Win32_OperatingSystem reports both values in kilobytes, so dividing by 1024 gives MB.
        /// Only the first instance whose values parse is used, and (0, 0) is returned if none does.
        /// </summary>
        private Tuple<int, int> GetTotalRAMMB()
        {
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher("SELECT TotalVisibleMemorySize, FreePhysicalMemory FROM Win32_OperatingSystem"))
            {
                foreach (ManagementObject queryObj in mos.Get())
                {   
                    if(ulong.TryParse(queryObj["TotalVisibleMemorySize"].ToString(), out ulong string1) && ulong.TryParse(queryObj["FreePhysicalMemory"].ToString(), out ulong string2))
                    {
                        return new Tuple<int, int>((int)(string1 / 1024), (int)(string2 / 1024));
                    }
                }
            }
            return new Tuple<int, int>(0, 0);
        }

        /// <summary>
        /// Applies the same kilobyte-to-MB conversion as GetTotalRAMMB to the total alone, and
        /// returns 0 when nothing parses.
        /// </summary>
        private int GetAllRAMMB()
        {
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher("SELECT TotalVisibleMemorySize FROM Win32_OperatingSystem"))
            {
                foreach (ManagementObject queryObj in mos.Get())
                {
                    if (ulong.TryParse(queryObj["TotalVisibleMemorySize"].ToString(), out ulong TotalRAM))
                    {
                        return (int)(TotalRAM / 1024);
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Reads the formatted _Total processor counter, a single percentage for the whole machine,
        /// and returns 0 if the query yields no instance.
        /// </summary>
        private int GetTotalCPUUsage()
        {
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("select PercentProcessorTime from Win32_PerfFormattedData_PerfOS_Processor where Name='_Total'"))
            {
                foreach (var item in searcher.Get())
                {
                    return Convert.ToInt32(item["PercentProcessorTime"]);
                }
            }
            return 0;
        }

        /// <summary>
        /// Each process name contributes only its first matching instance, because of the break. A
        /// process's PercentProcessorTime can exceed 100 on multi-core machines, so it is divided
        /// by the core count: 200 on 8 cores adds 25. An exception for one name is caught and the
        /// loop moves on, keeping the totals gathered from the other names.
        /// </summary>
        private void UpdateProcessInfo()
        {
            CPUUsage = 0;
            RAMUsageMB = 0;
            foreach (var item in Processes)
            {
                try
                {
                    using (ManagementObjectSearcher Searcher = new ManagementObjectSearcher("SELECT PercentProcessorTime, WorkingSetPrivate FROM Win32_PerfFormattedData_PerfProc_Process WHERE Name = '" + item + "'"))
                    {
                        foreach (ManagementObject queryObj in Searcher.Get())
                        {
                            int ProcessorTime = Convert.ToInt32(queryObj["PercentProcessorTime"]);
                            CPUUsage += ProcessorTime > 0 ? (ProcessorTime / Environment.ProcessorCount) : 0;
                            RAMUsageMB += Convert.ToInt32(queryObj["WorkingSetPrivate"]);
                            break;
                        }
                    }
                }
                catch { }
            }
        }
    }
}
