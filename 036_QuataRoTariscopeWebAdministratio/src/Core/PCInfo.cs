/*
 * Collects hardware and OS identifiers into a string dictionary with fixed keys. It uses WMI
 * queries on Windows or shell commands on Linux, picked by the runtime platform, and always adds a
 * network adapter address. GetInfo is the only public entry and calls each platform getter in
 * turn. Every Linux and Windows getter except Windows.GetHDD swallows its failures and returns
 * "Unknown", so one absent device does not stop collection. Windows.GetHDD rethrows instead, so
 * GetInfo can throw on Windows. The nested classes keep no state, so calls may be repeated in any
 * order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;
using System.IO;
using System.Runtime.InteropServices;
using QuataRo.Tariscope.WebAdministration.Share;


namespace QuataRo.Tariscope.WebAdministration.License.Core
{
    class PCInfo
    {
        /// <summary>
        /// Each getter here passes a command string to Unix.Bash and returns its output; an
        /// exception or blank output falls through to "Unknown".
        /// </summary>
        private class Linux
        {
            public static string GetCPU()
            {
                string Result = string.Empty;
                try
                {
                    // Only the first matching line is kept, then the label and surrounding
                    // whitespace are stripped so just the value after "=" remains.
                    Result = Unix.Bash("cpuid | grep 'processor serial number =' -m 1").Replace("processor serial number =", "").Trim();
                }
                catch
                {
                }

                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }

            public static string GetMotherBoard()
            {
                string Result = string.Empty;
                try
                {
                    // The whole command output is returned untrimmed, so any change in its
                    // formatting changes the identifier that GetInfo reports.
                    Result = Unix.Bash("inxi -M");
                }
                catch
                {
                }
                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }

            public static string GetSoundCard()
            {
                string Result = string.Empty;
                try
                {
                    Result = Unix.Bash("inxi -A");
                }
                catch
                {
                }
                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }

            public static string GetOS()
            {
                string Result = string.Empty;
                try
                {
                    Result = Unix.Bash("cat /etc/machine-id");
                }
                catch
                {
                }

                // When the first read fails or comes back blank, the setup command is run and the
                // file is read a second time; failures in either step are ignored and end in
                // "Unknown".
                if (string.IsNullOrWhiteSpace(Result))
                {
                    try
                    {
                        Unix.Bash("systemd-machine-id-setup");
                    }
                    catch
                    {
                    }

                    try
                    {
                        Result = Unix.Bash("cat /etc/machine-id");
                    }
                    catch
                    {
                    }
                }

                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }

            public static string GetUUID()
            {
                string Result = string.Empty;
                try
                {
                    // Keeps kernel log lines mentioning both UUID and Kernel and cuts text around
                    // the value with two sed substitutions; the result depends on the log still
                    // holding such a line.
                    Result = Unix.Bash("dmesg | grep UUID | grep \"Kernel\" | sed \"s /.* UUID =//g\" | sed \"s/\\ ro\\ quiet.*//g\"");
                }
                catch
                {
                }

                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }

            public static string GetHDD()
            {
                string Result = string.Empty;
                try
                {
                    Result = Unix.Bash("inxi -D | grep ID");
                }
                catch
                {
                }
                if (!string.IsNullOrWhiteSpace(Result))
                    return Result;

                return "Unknown";
            }
        }

        /// <summary>
        /// Each getter queries WMI in root\CIMV2 and returns one property of the first object
        /// found; an empty result or any exception, including ToString on a null property, yields
        /// "Unknown".
        /// </summary>
        private class Windows
        {
            public static string GetUUID()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT UUID FROM Win32_ComputerSystemProduct"))
                    {
                        // The loop returns on its first pass, so with several devices only the
                        // first one WMI lists is used.
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["UUID"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            public static string GetCDRom()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_CDROMDrive"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["DeviceID"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            public static string GetSoundCard()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SoundDevice"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["DeviceID"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            public static string GetOS()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM CIM_OperatingSystem"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["SerialNumber"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            public static string GetCPU()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_Processor"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["ProcessorId"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            public static string GetMotherBoard()
            {
                try
                {
                    using (ManagementObjectSearcher moHD = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM CIM_Card"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            return mo["SerialNumber"].ToString();
                        }
                    }
                }
                catch
                {
                }

                return "Unknown";
            }

            /// <summary>
            /// Joins the model of the first disk drive whose Capabilities array is present and
            /// lacks the value 7 with the serial number of the matching physical media entry.
            /// Unlike the other getters it rethrows errors and can return null when nothing is
            /// found.
            /// </summary>
            public static string GetHDD()
            {
                string hddID = null;
                string deviceID = string.Empty;
                try
                {
                    using (var moHD = new ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive"))
                    {
                        foreach (ManagementObject mo in moHD.Get())
                        {
                            var model = mo["Model"].ToString();
                            var interfaceType = mo["InterfaceType"].ToString();
                            // A drive with no Capabilities value fails the null check below and is
                            // skipped.
                            var capabilities = (ushort[])mo["Capabilities"];
                            if (capabilities != null &&
                                capabilities.ToList().Contains(7) == false)
                            {
                                deviceID = mo.Path.ToString();
                                // Keeps the WMI object path from its first run of three
                                // backslashes onward; that tail is matched below against physical
                                // media paths to find the same drive.
                                deviceID = deviceID.Substring(deviceID.IndexOf("\\" + "\\" + "\\", StringComparison.Ordinal));
                                hddID = model;
                                break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw ex;
                }

                try
                {
                    using (var moHD = new ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia"))
                    {
                        foreach (ManagementObject mo in moHD.Get().Cast<ManagementObject>().ToList())
                        {
                            // Media qualify only with a serial number, Removable false (a null
                            // Removable converts to false) and a path containing the drive tail;
                            // the first match wins.
                            if (mo["SerialNumber"] != null &&
                                Convert.ToBoolean(mo["Removable"]) == false &&
                                mo.Path.ToString().Contains(deviceID))
                            {
                                // String concatenation treats a null hddID as empty, so the result
                                // is the serial alone; for example model "Disk1" and serial "123"
                                // give "Disk1123".
                                hddID += mo["SerialNumber"].ToString();
                                break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw ex;
                }

                return hddID;
            }
        }

        private class Share
        {
            /// <summary>
            /// Returns the address of the first adapter, in the order the OS lists them, that is up
            /// and neither loopback nor tunnel; with several such adapters, a change in that order
            /// changes the result. Exceptions are not caught here.
            /// </summary>
            public static string GetMAC()
            {
                foreach (NetworkInterface ni in NetworkInterface.GetAllNetworkInterfaces())
                {
                    if (ni.OperationalStatus == OperationalStatus.Up &&
                        ni.NetworkInterfaceType != NetworkInterfaceType.Loopback &&
                        ni.NetworkInterfaceType != NetworkInterfaceType.Tunnel
                    )
                    {
                        return ni.GetPhysicalAddress().ToString();
                    }
                }

                // No suitable adapter, return a fixed MAC
                return "FFFFF91BB2FF";
            }
        }

        /// <summary>
        /// Builds a new dictionary on each call: 8 entries on Windows (including CDROMID), 7 on
        /// Linux (no CDROMID) and only MAC on any other OS. Each key is added once per branch, so
        /// Add never meets a duplicate.
        /// </summary>
        public static Dictionary<string,string> GetInfo()
        {
            Dictionary<string,string> Result = new Dictionary<string,string>();
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                Result.Add("ProcessorId", Windows.GetCPU()); // Processor ID on this computer
                Result.Add("CardID", Windows.GetMotherBoard()); // Motherboard ID
                Result.Add("OSSerialNumber", Windows.GetOS()); // Windows serial number on this computer
                Result.Add("SoundCardID", Windows.GetSoundCard()); // Sound card (if exist)
                Result.Add("CDROMID", Windows.GetCDRom()); // CDROM serial number on this computer
                Result.Add("UUID", Windows.GetUUID()); // UUID
                Result.Add("HDD", Windows.GetHDD()); // HDD
            }
            else
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                Result.Add("ProcessorId", Linux.GetCPU()); // Processor ID on this computer
                Result.Add("CardID", Linux.GetMotherBoard()); // Motherboard ID
                Result.Add("OSSerialNumber", Linux.GetOS()); // Machine ID on this computer
                Result.Add("SoundCardID", Linux.GetSoundCard()); // Sound card (if exist)
                Result.Add("UUID", Linux.GetUUID()); // UUID
                Result.Add("HDD", Linux.GetHDD()); // HDD
            }
            // Placed after the platform branches so every platform, including unmatched ones, gets
            // a MAC entry.
            Result.Add("MAC", Share.GetMAC()); // Mac address

            return Result;
        }
    }
}
