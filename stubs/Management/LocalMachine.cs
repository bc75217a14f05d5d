// Stand-in for WMI (System.Management): the local Win32_* classes, answered from this machine's own
// facts (/proc, /sys, /etc, uname, lpstat where present), boxed in WMI's types. A class this machine
// has no facts for has no instances. Each class carries the properties its callers read; a property
// with no fact here is null, as WMI gives it on a PC that does not report it.
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using Row = System.Collections.Generic.Dictionary<string, object>;

namespace System.Management
{
    internal static class LocalMachine
    {
        private static readonly Dictionary<string, string> Schema = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "Win32_1394Controller", "Availability DeviceID Manufacturer Name Status" },
            { "Win32_BaseBoard", "HostingBoard Manufacturer Model Name Product RequiresDaughterBoard SerialNumber Status Version" },
            { "Win32_Battery", "Availability BatteryRechargeTime BatteryStatus Chemistry DesignCapacity DesignVoltage DeviceID EstimatedChargeRemaining EstimatedRunTime ExpectedBatteryLife ExpectedLife FullChargeCapacity MaxRechargeTime Name TimeOnBattery TimeToFullCharge" },
            { "Win32_BIOS", "BIOSCharacteristics IdentificationCode Manufacturer Name ReleaseDate SerialNumber SMBIOSBIOSVersion Status Version" },
            { "Win32_CDROMDrive", "Availability DeviceID Drive DriveIntegrity Manufacturer MaxMediaSize MediaType Name Size Status" },
            { "Win32_ComputerSystem", "BootupState Domain DomainRole InfraredSupported Manufacturer Model Name NumberOfProcessors OEMStringArray PowerManagementSupported PowerState PowerSupplyState Status SystemType ThermalState TotalPhysicalMemory UserName WakeUpType" },
            { "Win32_DesktopMonitor", "Availability DeviceID DisplayType MonitorManufacturer MonitorType Name PixelsPerXLogicalInch PixelsPerYLogicalInch ScreenHeight ScreenWidth Status" },
            { "Win32_DiskDrive", "Availability BytesPerSector DeviceID Index InterfaceType Manufacturer MaxMediaSize MediaType Model Name Signature Size Status TotalHeads" },
            { "Win32_Fan", "ActiveCooling Availability DeviceID Name PNPDeviceID Status VariableSpeed" },
            { "Win32_HeatPipe", "ActiveCooling Availability DeviceID Name PNPDeviceID Status" },
            { "Win32_IDEController", "Availability Caption DeviceID Manufacturer MaxNumberControlled Name ProtocolSupported Status" },
            { "Win32_InfraredDevice", "Availability DeviceID Manufacturer Name Status" },
            { "Win32_Keyboard", "Availability DeviceID Layout Name NumberOfFunctionKeys Status" },
            { "Win32_NetworkAdapter", "AdapterType Availability Caption DeviceID Index MACAddress Manufacturer MaxSpeed Name NetConnectionID NetConnectionStatus Speed Status" },
            { "Win32_NetworkAdapterConfiguration", "DatabasePath DefaultIPGateways Description DHCPEnabled DHCPLeaseExpires DHCPLeaseObtained DHCPServer DNSDomain DNSEnabledForWINSResolution DNSHostName Index IPAddress IPEnabled IPFilterSecurityEnabled IPPortSecurityEnabled IPSubnet IPUseZeroBroadcast IPXAddress IPXEnabled MACAddress ServiceName TcpipNetbiosOptions TcpNumConnections WINSEnableLMHostsLookup WINSHostLookupFile WINSPrimaryServer WINSSecondaryServer" },
            { "Win32_OperatingSystem", "BootDevice BuildNumber BuildType Caption CodeSet CountryCode CurrentTimeZone Distributed ForegroundApplicationBoost FreePhysicalMemory FreeVirtualMemory LastBootUpTime LocalDateTime Locale Manufacturer MaxNumberOfProcesses Name NumberOfLicensedUsers NumberOfProcesses NumberOfUsers Organization OSLanguage OSProductSuite OSType RegisteredUser SerialNumber ServicePackMajorVersion ServicePackMinorVersion Status SystemDevice SystemDirectory Version WindowsDirectory" },
            { "Win32_ParallelPort", "Availability DeviceID Name Status" },
            { "Win32_PCMCIAController", "Availability DeviceID Manufacturer Name Status" },
            { "Win32_PhysicalMemory", "BankLabel Capacity FormFactor HotSwappable Manufacturer MemoryType Model Name SerialNumber Speed" },
            { "Win32_PointingDevice", "Availability DeviceID DeviceInterface HardwareType Manufacturer Name NumberOfButtons PointingType Resolution SampleRate Status" },
            { "Win32_PortableBattery", "Availability BatteryStatus Chemistry DesignCapacity DesignVoltage DeviceID EstimatedChargeRemaining EstimatedRunTime ExpectedLife FullChargeCapacity MaxRechargeTime Name TimeOnBattery TimeToFullCharge" },
            { "Win32_PortConnector", "InternalReferenceDesignator Name PoweredOn Status" },
            { "Win32_POTSModem", "AnswerMode AttachedTo Availability CountriesSupported DeviceID DeviceType DialType DriverDate Model ModemInfPath PortSubClass Prefix ProviderName RingsBeforeAnswer Status StringFormat SupportsCallback TimeOfLastReset" },
            { "Win32_Printer", "Attributes Availability DeviceID DriverName Name Network PortName PrinterStatus PrintProcessor ServerName" },
            { "Win32_PrinterConfiguration", "Collate Color DitherType DriverVersion Duplex HorizontalResolution ICMIntent ICMMethod MediaType Name Orientation PaperSize Scale TTOption VerticalResolution" },
            { "Win32_Processor", "Architecture Availability Caption CpuStatus CurrentClockSpeed CurrentVoltage DeviceID Family Manufacturer MaxClockSpeed Name ProcessorId ProcessorType Revision Role SocketDesignation Status UniqueId Version" },
            { "Win32_Refrigeration", "ActiveCooling Availability DeviceID Name PNPDeviceID Status" },
            { "Win32_SCSIController", "Availability Caption DeviceID DriverName HardwareVersion Manufacturer MaxTransferRate Name ProtectionManagement ProtocolSupported Status" },
            { "Win32_SerialPort", "Availability DeviceID MaxBaudRate Name ProtocolSupported ProviderType Status" },
            { "Win32_SoundDevice", "Availability DeviceID Manufacturer ProductName Status" },
            { "Win32_SystemEnclosure", "AudibleAlarm CableManagementStrategy HeatGeneration LockPresent Manufacturer Model Name NumberOfPowerCords Status Tag VisibleAlarm" },
            { "Win32_USBController", "Availability DeviceID Manufacturer Name Status" },
            { "Win32_VideoController", "AdapterDACType AdapterRAM Availability CurrentRefreshRate Description DeviceID DriverDate DriverVersion MaxRefreshRate MinRefreshRate Monochrome Name ProtocolSupported Status VideoArchitecture VideoMemoryType VideoModeDescription VideoProcessor" },
        };

        /// <summary>The instances of a class, or null when WMI has no such class.</summary>
        public static IEnumerable<Row> Instances(string className)
        {
            string names;
            if (!Schema.TryGetValue(className, out names)) return null;
            List<Row> rows;
            switch (className.ToLowerInvariant())
            {
                case "win32_processor": rows = Processors(); break;
                case "win32_operatingsystem": rows = One(OperatingSystem()); break;
                case "win32_computersystem": rows = One(ComputerSystem()); break;
                case "win32_bios": rows = One(Bios()); break;
                case "win32_baseboard": rows = One(BaseBoard()); break;
                case "win32_systemenclosure": rows = One(Enclosure()); break;
                case "win32_diskdrive": rows = Disks(false); break;
                case "win32_cdromdrive": rows = Disks(true); break;
                case "win32_networkadapter": rows = Adapters(false); break;
                case "win32_networkadapterconfiguration": rows = Adapters(true); break;
                case "win32_videocontroller": rows = Pci(0x03, -1, "VideoController"); break;
                case "win32_idecontroller": rows = Pci(0x01, 0x01, null); break;
                case "win32_scsicontroller": rows = Pci(0x01, 0x00, null).Concat(Pci(0x01, 0x07, null)).ToList(); break;
                case "win32_usbcontroller": rows = Pci(0x0C, 0x03, null); break;
                case "win32_1394controller": rows = Pci(0x0C, 0x00, null); break;
                case "win32_pcmciacontroller": rows = Pci(0x06, 0x05, null).Concat(Pci(0x06, 0x07, null)).ToList(); break;
                case "win32_desktopmonitor": rows = Monitors(); break;
                case "win32_keyboard": rows = InputDevices("leds"); break;
                case "win32_pointingdevice": rows = InputDevices("mouse"); break;
                case "win32_sounddevice": rows = SoundCards(); break;
                case "win32_serialport": rows = SerialPorts(); break;
                case "win32_parallelport": rows = ParallelPorts(); break;
                case "win32_fan": rows = Fans(); break;
                case "win32_battery":
                case "win32_portablebattery": rows = Batteries(); break;
                case "win32_printer": rows = Printers(false); break;
                case "win32_printerconfiguration": rows = Printers(true); break;
                // No Linux source: heat pipes, refrigeration, infrared, modems; memory banks and
                // port connectors live only in the SMBIOS table.
                default: rows = new List<Row>(); break;
            }
            foreach (Row r in rows)
                foreach (string n in names.Split(' '))
                    if (!r.ContainsKey(n)) r[n] = null;
            return rows;
        }

        private static List<Row> One(Row r) { return r == null ? new List<Row>() : new List<Row> { r }; }

        // ---- reading facts ----
        private static string Read(string path)
        {
            try
            {
                string s = File.ReadAllText(path).Trim('\n', '\0', ' ', '\t');
                return s.Length == 0 ? null : s;
            }
            catch { return null; }
        }

        [System.Runtime.InteropServices.DllImport("libc", SetLastError = true)]
        private static extern int readlink(string path, byte[] buffer, int size);

        /// <summary>The target of a symbolic link (sysfs links a device to its bus and driver), or null.</summary>
        private static string Link(string path)
        {
            try
            {
                var b = new byte[4096];
                int n = readlink(path, b, b.Length);
                return n > 0 ? System.Text.Encoding.UTF8.GetString(b, 0, n) : null;
            }
            catch { return null; }
        }

        private static string Dmi(string name) { return Read("/sys/class/dmi/id/" + name); }

        private static long? Num(string path)
        {
            long v;
            string s = Read(path);
            return s != null && long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : (long?)null;
        }

        private static string[] Dirs(string path, string pattern)
        {
            try { return Directory.GetFileSystemEntries(path, pattern).OrderBy(d => d, StringComparer.Ordinal).ToArray(); }
            catch { return new string[0]; }
        }

        private static Dictionary<string, string> KeyValues(string path, char sep)
        {
            var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string text = Read(path);
            if (text == null) return d;
            foreach (string line in text.Split('\n'))
            {
                int i = line.IndexOf(sep);
                if (i > 0) d[line.Substring(0, i).Trim()] = line.Substring(i + 1).Trim().Trim('"');
            }
            return d;
        }

        private static Dictionary<string, string> MemInfo()
        {
            return KeyValues("/proc/meminfo", ':');
        }

        private static ulong? MemKb(Dictionary<string, string> mem, string key)
        {
            string v;
            ulong n;
            if (!mem.TryGetValue(key, out v)) return null;
            return ulong.TryParse(v.Split(' ')[0], out n) ? n : (ulong?)null;
        }

        private static string Run(string program, string args)
        {
            foreach (string dir in (Environment.GetEnvironmentVariable("PATH") ?? "").Split(':'))
            {
                if (dir.Length == 0 || !File.Exists(Path.Combine(dir, program))) continue;
                try
                {
                    var psi = new ProcessStartInfo(Path.Combine(dir, program), args)
                    { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
                    using (Process p = Process.Start(psi))
                    {
                        string o = p.StandardOutput.ReadToEnd();
                        p.WaitForExit(10000);
                        return p.ExitCode == 0 ? o : null;
                    }
                }
                catch { return null; }
            }
            return null;
        }

        /// <summary>WMI's CIM_DATETIME text: yyyymmddHHMMSS.mmmmmmsUUU (UUU = minutes from UTC).</summary>
        internal static string WmiDate(DateTime t)
        {
            int offset = (int)TimeZoneInfo.Local.GetUtcOffset(t).TotalMinutes;
            return t.ToString("yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture) + (offset < 0 ? "-" : "+") + Math.Abs(offset).ToString("000");
        }

        private static string Machine() { return Read("/proc/sys/kernel/arch") ?? Run("uname", "-m")?.Trim(); }

        // ---- processor ----
        private static List<Row> Processors()
        {
            var rows = new List<Row>();
            string text = Read("/proc/cpuinfo");
            if (text == null) return rows;
            var seen = new HashSet<string>();
            foreach (string block in text.Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                var c = new Dictionary<string, string>();
                foreach (string line in block.Split('\n'))
                {
                    int i = line.IndexOf(':');
                    if (i > 0) c[line.Substring(0, i).Trim()] = line.Substring(i + 1).Trim();
                }
                string socket = Get(c, "physical id") ?? "0";
                if (!c.ContainsKey("processor") || !seen.Add(socket)) continue; // one instance a socket
                var r = new Row();
                r["DeviceID"] = "CPU" + (rows.Count);
                r["Name"] = Get(c, "model name") ?? Get(c, "Processor");
                r["Manufacturer"] = Get(c, "vendor_id") ?? Get(c, "CPU implementer");
                int family, model, stepping;
                bool x86 = int.TryParse(Get(c, "cpu family"), out family) & int.TryParse(Get(c, "model"), out model)
                           & int.TryParse(Get(c, "stepping"), out stepping);
                string arch = Machine();
                if (x86)
                {
                    string a = Get(c, "vendor_id") == "GenuineIntel" ? "Intel64" : Get(c, "vendor_id") == "AuthenticAMD" ? "AMD64" : arch;
                    r["Caption"] = a + " Family " + family + " Model " + model + " Stepping " + stepping;
                    r["Revision"] = (ushort)(((model & 0xFF) << 8) | (stepping & 0xFF));
                    r["ProcessorId"] = ProcessorId(family, model, stepping, Get(c, "flags"));
                }
                switch (arch)
                {
                    case "x86_64": r["Architecture"] = (ushort)9; break;
                    case "i386": case "i486": case "i586": case "i686": r["Architecture"] = (ushort)0; break;
                    case "aarch64": r["Architecture"] = (ushort)12; break;
                    case "ia64": r["Architecture"] = (ushort)6; break;
                    default: if (arch != null && arch.StartsWith("arm")) r["Architecture"] = (ushort)5; break;
                }
                double mhz;
                if (double.TryParse(Get(c, "cpu MHz"), NumberStyles.Float, CultureInfo.InvariantCulture, out mhz))
                    r["CurrentClockSpeed"] = (uint)Math.Round(mhz);
                long? max = Num("/sys/devices/system/cpu/cpu" + Get(c, "processor") + "/cpufreq/cpuinfo_max_freq");
                r["MaxClockSpeed"] = max.HasValue ? (uint)(max.Value / 1000) : r.ContainsKey("CurrentClockSpeed") ? r["CurrentClockSpeed"] : null;
                r["ProcessorType"] = (ushort)3;   // central processor
                r["Role"] = "CPU";
                r["CpuStatus"] = (ushort)1;       // enabled: it runs this code
                r["Availability"] = (ushort)3;    // running
                r["Status"] = "OK";
                rows.Add(r);
            }
            return rows;
        }

        private static string Get(Dictionary<string, string> d, string k)
        {
            string v;
            return d.TryGetValue(k, out v) && v.Length > 0 ? v : null;
        }

        /// <summary>CPUID leaf 1 as WMI shows it: EDX feature bits, then the EAX signature.</summary>
        private static string ProcessorId(int family, int model, int stepping, string flags)
        {
            int baseFamily = family >= 15 ? 15 : family;
            int extFamily = family >= 15 ? family - 15 : 0;
            uint eax = (uint)((stepping & 0xF) | ((model & 0xF) << 4) | (baseFamily << 8) | (((model >> 4) & 0xF) << 16) | (extFamily << 20));
            string[] bits = { "fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov",
                              "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe" };
            var have = new HashSet<string>((flags ?? "").Split(' '));
            uint edx = 0;
            for (int i = 0; i < bits.Length; i++) if (bits[i].Length > 0 && have.Contains(bits[i])) edx |= 1u << i;
            return edx.ToString("X8") + eax.ToString("X8");
        }

        // ---- operating system and computer ----
        private static Row OperatingSystem()
        {
            var osr = KeyValues("/etc/os-release", '=');
            var mem = MemInfo();
            var r = new Row();
            string pretty = Get(osr, "PRETTY_NAME") ?? Read("/proc/sys/kernel/ostype");
            string root = RootDevice();
            r["Caption"] = pretty;
            r["Name"] = pretty + "|/|" + root;
            r["Version"] = Read("/proc/sys/kernel/osrelease");
            r["BuildNumber"] = Read("/proc/sys/kernel/version");
            r["OSType"] = (ushort)36;  // CIM: LINUX
            r["SystemDevice"] = root;
            string cmd = Read("/proc/cmdline") ?? "";
            r["BootDevice"] = cmd.Split(' ').Where(a => a.StartsWith("root=")).Select(a => a.Substring(5)).FirstOrDefault() ?? root;
            r["CurrentTimeZone"] = (short)TimeZoneInfo.Local.GetUtcOffset(DateTime.Now).TotalMinutes;
            r["LocalDateTime"] = WmiDate(DateTime.Now);
            string up = Read("/proc/uptime");
            double secs;
            if (up != null && double.TryParse(up.Split(' ')[0], NumberStyles.Float, CultureInfo.InvariantCulture, out secs))
                r["LastBootUpTime"] = WmiDate(DateTime.Now.AddSeconds(-secs));
            ulong? avail = MemKb(mem, "MemAvailable") ?? MemKb(mem, "MemFree");
            r["FreePhysicalMemory"] = avail;
            if (avail.HasValue) r["FreeVirtualMemory"] = avail.Value + (MemKb(mem, "SwapFree") ?? 0);
            r["NumberOfProcesses"] = (uint)Dirs("/proc", "*").Count(d => Path.GetFileName(d).All(char.IsDigit));
            long? pidMax = Num("/proc/sys/kernel/pid_max");
            if (pidMax.HasValue) r["MaxNumberOfProcesses"] = (uint)pidMax.Value;
            r["NumberOfUsers"] = (uint)LoggedOnUsers().Count;
            CultureInfo ci = CultureInfo.CurrentCulture;
            if (!ci.Equals(CultureInfo.InvariantCulture))
            {
                r["OSLanguage"] = (uint)ci.LCID;
                r["Locale"] = ci.LCID.ToString("X4");
                r["CodeSet"] = ci.TextInfo.ANSICodePage.ToString(CultureInfo.InvariantCulture);
            }
            r["Status"] = "OK";
            return r;
        }

        private static string RootDevice()
        {
            string mounts = Read("/proc/mounts") ?? "";
            return mounts.Split('\n').Select(l => l.Split(' ')).Where(f => f.Length > 1 && f[1] == "/").Select(f => f[0]).LastOrDefault();
        }

        /// <summary>Users with a login session, from the utmp records (type 7, user at byte 44).</summary>
        private static HashSet<string> LoggedOnUsers()
        {
            var users = new HashSet<string>();
            try
            {
                byte[] b = File.ReadAllBytes(File.Exists("/run/utmp") ? "/run/utmp" : "/var/run/utmp");
                for (int i = 0; i + 384 <= b.Length; i += 384)
                    if (BitConverter.ToInt32(b, i) == 7)
                        users.Add(System.Text.Encoding.ASCII.GetString(b, i + 44, 32).TrimEnd('\0'));
            }
            catch { }
            return users;
        }

        private static int Sockets()
        {
            string text = Read("/proc/cpuinfo") ?? "";
            var ids = new HashSet<string>(text.Split('\n').Where(l => l.StartsWith("physical id")).Select(l => l.Split(':')[1].Trim()));
            return Math.Max(ids.Count, text.Contains("processor") ? 1 : 0);
        }

        private static Row ComputerSystem()
        {
            var r = new Row();
            r["Name"] = Environment.MachineName;
            string domain = null;
            try { domain = IPGlobalProperties.GetIPGlobalProperties().DomainName; } catch { }
            if (string.IsNullOrEmpty(domain) || domain == "(none)") domain = null;
            r["Domain"] = domain;
            r["DomainRole"] = (ushort)(domain == null ? 0 : 1); // standalone / member workstation
            r["Manufacturer"] = Dmi("sys_vendor");
            r["Model"] = Dmi("product_name");
            r["NumberOfProcessors"] = (uint)Sockets();
            ulong? total = MemKb(MemInfo(), "MemTotal");
            if (total.HasValue) r["TotalPhysicalMemory"] = total.Value * 1024;
            switch (Machine())
            {
                case "x86_64": r["SystemType"] = "x64-based PC"; break;
                case "i686": case "i386": r["SystemType"] = "X86-based PC"; break;
                case "aarch64": r["SystemType"] = "ARM64-based PC"; break;
            }
            r["UserName"] = Environment.UserDomainName + "\\" + Environment.UserName;
            r["Status"] = "OK";
            return r;
        }

        // ---- firmware (DMI, where the kernel shows it) ----
        private static Row Bios()
        {
            if (Dmi("bios_vendor") == null && Dmi("bios_version") == null) return null;
            var r = new Row();
            r["Manufacturer"] = Dmi("bios_vendor");
            r["Name"] = r["SMBIOSBIOSVersion"] = Dmi("bios_version");
            r["Version"] = Dmi("bios_release") ?? Dmi("bios_version");
            r["SerialNumber"] = Dmi("product_serial");
            DateTime d;
            if (DateTime.TryParseExact(Dmi("bios_date") ?? "", "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out d))
                r["ReleaseDate"] = d.ToString("yyyyMMdd", CultureInfo.InvariantCulture) + "000000.000000+000";
            r["Status"] = "OK";
            return r;
        }

        private static Row BaseBoard()
        {
            if (Dmi("board_vendor") == null && Dmi("board_name") == null) return null;
            var r = new Row();
            r["Name"] = "Base Board";
            r["Manufacturer"] = Dmi("board_vendor");
            r["Product"] = Dmi("board_name");
            r["Version"] = Dmi("board_version");
            r["SerialNumber"] = Dmi("board_serial");
            r["HostingBoard"] = true;
            r["Status"] = "OK";
            return r;
        }

        private static Row Enclosure()
        {
            if (Dmi("chassis_type") == null) return null;
            var r = new Row();
            r["Name"] = "System Enclosure";
            r["Tag"] = "System Enclosure 0";
            r["Manufacturer"] = Dmi("chassis_vendor");
            r["Model"] = Dmi("chassis_version");
            return r;
        }

        // ---- block devices ----
        private static List<Row> Disks(bool cdrom)
        {
            var rows = new List<Row>();
            foreach (string dev in Dirs("/sys/block", "*"))
            {
                string name = Path.GetFileName(dev);
                if (!Directory.Exists(dev + "/device") || name.StartsWith("sr") != cdrom) continue;
                var r = new Row();
                string model = Read(dev + "/device/model"), vendor = Read(dev + "/device/vendor");
                long? sectors = Num(dev + "/size");
                r["Manufacturer"] = vendor;
                r["Status"] = "OK";
                if (cdrom)
                {
                    r["DeviceID"] = "/dev/" + name;
                    r["Name"] = model ?? name;
                    if (sectors > 0) r["Size"] = (ulong)sectors.Value * 512;
                    rows.Add(r);
                    continue;
                }
                r["Index"] = (uint)rows.Count;
                r["DeviceID"] = r["Name"] = @"\\.\PHYSICALDRIVE" + rows.Count;
                r["Model"] = model;
                if (sectors.HasValue) r["Size"] = (ulong)sectors.Value * 512;
                long? bps = Num(dev + "/queue/logical_block_size");
                if (bps.HasValue) r["BytesPerSector"] = (uint)bps.Value;
                r["MediaType"] = Num(dev + "/removable") == 1 ? "Removable Media" : "Fixed hard disk media";
                string real = Link(dev) ?? "";
                r["InterfaceType"] = real.Contains("/usb") ? "USB" : real.Contains("/ata") ? "IDE" : "SCSI";
                r["Signature"] = MbrSignature("/dev/" + name);
                rows.Add(r);
            }
            return rows;
        }

        /// <summary>The disk signature of an MBR disk (bytes 440-443); null for GPT or unreadable disks.</summary>
        private static object MbrSignature(string device)
        {
            try
            {
                var b = new byte[512];
                using (var f = new FileStream(device, FileMode.Open, FileAccess.Read))
                    if (f.Read(b, 0, 512) < 512) return null;
                if (b[510] != 0x55 || b[511] != 0xAA || b[450] == 0xEE) return null;
                return BitConverter.ToUInt32(b, 440);
            }
            catch { return null; }
        }

        // ---- network ----
        private static List<Row> Adapters(bool config)
        {
            var rows = new List<Row>();
            var nics = new Dictionary<string, NetworkInterface>();
            try { foreach (NetworkInterface n in NetworkInterface.GetAllNetworkInterfaces()) nics[n.Name] = n; } catch { }
            foreach (string dev in Dirs("/sys/class/net", "*"))
            {
                string name = Path.GetFileName(dev);
                if (Num(dev + "/type") == 772) continue; // loopback
                var r = new Row();
                uint index = (uint)(Num(dev + "/ifindex") ?? rows.Count);
                string mac = Read(dev + "/address");
                mac = mac == null || mac == "00:00:00:00:00:00" ? null : mac.ToUpperInvariant();
                string state = Read(dev + "/operstate");
                r["Index"] = index;
                r["MACAddress"] = mac;
                string driver = Link(dev + "/device/driver");
                if (driver != null) driver = Path.GetFileName(driver);
                if (!config)
                {
                    r["DeviceID"] = index.ToString(CultureInfo.InvariantCulture);
                    r["Name"] = name;
                    r["NetConnectionID"] = name;
                    r["Caption"] = "[" + index.ToString("00000000") + "] " + name;
                    if (Num(dev + "/type") == 1) r["AdapterType"] = "Ethernet 802.3";
                    long? speed = Num(dev + "/speed");
                    if (speed > 0) r["Speed"] = (ulong)speed.Value * 1000000UL;
                    r["NetConnectionStatus"] = (ushort)(state == "up" ? 2 : state == "down" || state == "lowerlayerdown" ? 7 : 0);
                    if (state == "up") r["Availability"] = (ushort)3;
                    rows.Add(r);
                    continue;
                }
                r["Description"] = name;
                r["ServiceName"] = driver;
                r["DNSHostName"] = Environment.MachineName;
                var resolv = KeyValues("/etc/resolv.conf", ' ');
                r["DNSDomain"] = Get(resolv, "domain") ?? Get(resolv, "search")?.Split(' ')[0];
                NetworkInterface nic;
                var ips = new List<string>();
                var masks = new List<string>();
                if (nics.TryGetValue(name, out nic))
                {
                    IPInterfaceProperties p = null;
                    try { p = nic.GetIPProperties(); } catch { }
                    if (p != null)
                    {
                        foreach (UnicastIPAddressInformation u in p.UnicastAddresses.OrderBy(u => u.Address.AddressFamily == AddressFamily.InterNetwork ? 0 : 1))
                        {
                            string ip = u.Address.ToString().Split('%')[0];
                            ips.Add(ip);
                            masks.Add(u.Address.AddressFamily == AddressFamily.InterNetwork ? u.IPv4Mask?.ToString() : Ipv6Prefix(u.Address));
                        }
                        try { r["DHCPEnabled"] = p.GetIPv4Properties().IsDhcpEnabled; } catch { }
                        try { if (p.DhcpServerAddresses.Count > 0) r["DHCPServer"] = p.DhcpServerAddresses[0].ToString(); } catch { }
                    }
                }
                if (ips.Count > 0)
                {
                    r["IPAddress"] = ips.ToArray();
                    r["IPSubnet"] = masks.ToArray();
                }
                r["IPEnabled"] = ips.Count > 0 && state != "down";
                string[] gw = Gateways(name);
                if (gw.Length > 0) r["DefaultIPGateways"] = gw;
                rows.Add(r);
            }
            return rows.OrderBy(r => (uint)r["Index"]).ToList();
        }

        /// <summary>The prefix length of an IPv6 address, from /proc/net/if_inet6 (as WMI shows it, e.g. "64").</summary>
        private static string Ipv6Prefix(System.Net.IPAddress a)
        {
            string hex = string.Concat(a.GetAddressBytes().Select(b => b.ToString("x2")));
            foreach (string line in (Read("/proc/net/if_inet6") ?? "").Split('\n'))
            {
                string[] f = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length > 2 && f[0] == hex) return int.Parse(f[2], NumberStyles.HexNumber).ToString(CultureInfo.InvariantCulture);
            }
            return null;
        }

        /// <summary>Default IPv4 gateways of an interface, from the kernel's routing table.</summary>
        private static string[] Gateways(string iface)
        {
            var list = new List<string>();
            foreach (string line in (Read("/proc/net/route") ?? "").Split('\n').Skip(1))
            {
                string[] f = line.Split(new[] { '\t', ' ' }, StringSplitOptions.RemoveEmptyEntries);
                uint gw;
                if (f.Length > 2 && f[0] == iface && f[1] == "00000000" && uint.TryParse(f[2], NumberStyles.HexNumber, null, out gw) && gw != 0)
                    list.Add(new System.Net.IPAddress(gw).ToString());
            }
            return list.ToArray();
        }

        // ---- PCI controllers and video ----
        private static List<Row> Pci(int cls, int sub, string idPrefix)
        {
            var rows = new List<Row>();
            foreach (string dev in Dirs("/sys/bus/pci/devices", "*"))
            {
                long code;
                string c = Read(dev + "/class");
                if (c == null || !long.TryParse(c.Replace("0x", ""), NumberStyles.HexNumber, null, out code)) continue;
                if ((code >> 16) != cls || (sub >= 0 && ((code >> 8) & 0xFF) != sub)) continue;
                string ven = Read(dev + "/vendor")?.Replace("0x", "").ToUpperInvariant();
                string id = Read(dev + "/device")?.Replace("0x", "").ToUpperInvariant();
                string driver = Link(dev + "/driver");
                if (driver != null) driver = Path.GetFileName(driver);
                string vendorName, deviceName;
                PciNames(ven, id, out vendorName, out deviceName);
                var r = new Row();
                string pnp = "PCI\\VEN_" + ven + "&DEV_" + id + "\\" + Path.GetFileName(dev);
                r["DeviceID"] = idPrefix != null ? idPrefix + (rows.Count + 1) : pnp;
                r["Name"] = deviceName ?? driver;
                r["Manufacturer"] = vendorName;
                r["Caption"] = r["Name"];
                r["DriverName"] = driver;
                r["Status"] = driver != null ? "OK" : "Error";
                if (driver != null) r["Availability"] = (ushort)3;
                if (idPrefix != null)
                {
                    r["Description"] = r["Name"];
                    r["VideoProcessor"] = deviceName;
                    if (driver != null) r["DriverVersion"] = Read("/sys/module/" + driver.Replace('-', '_') + "/version");
                    if (((code >> 8) & 0xFF) == 0) r["VideoArchitecture"] = (ushort)5; // VGA
                }
                rows.Add(r);
            }
            return rows;
        }

        /// <summary>Vendor and device names from the system's pci.ids, where it is installed.</summary>
        private static void PciNames(string ven, string dev, out string vendor, out string device)
        {
            vendor = device = null;
            string file = new[] { "/usr/share/misc/pci.ids", "/usr/share/hwdata/pci.ids" }.FirstOrDefault(File.Exists);
            if (file == null || ven == null) return;
            bool inVendor = false;
            foreach (string line in File.ReadLines(file))
            {
                if (line.Length < 6 || line[0] == '#') continue;
                if (line[0] != '\t')
                {
                    if (inVendor) return;
                    inVendor = line.StartsWith(ven.ToLowerInvariant() + "  ");
                    if (inVendor) vendor = line.Substring(6);
                }
                else if (inVendor && line[1] != '\t' && dev != null && line.Substring(1).StartsWith(dev.ToLowerInvariant() + "  "))
                    device = line.Substring(7);
            }
        }

        // ---- displays, input, sound, ports, cooling, batteries ----
        private static List<Row> Monitors()
        {
            var rows = new List<Row>();
            foreach (string con in Dirs("/sys/class/drm", "card*-*"))
            {
                if (Read(con + "/status") != "connected") continue;
                var r = new Row();
                r["DeviceID"] = "DesktopMonitor" + (rows.Count + 1);
                r["Name"] = Path.GetFileName(con);
                try
                {
                    byte[] e = File.ReadAllBytes(con + "/edid");
                    if (e.Length >= 10)
                    {
                        int m = (e[8] << 8) | e[9];
                        r["MonitorManufacturer"] = new string(new[] { (char)('@' + ((m >> 10) & 31)), (char)('@' + ((m >> 5) & 31)), (char)('@' + (m & 31)) });
                    }
                }
                catch { }
                string mode = (Read(con + "/modes") ?? "").Split('\n')[0];
                string[] wh = mode.Split('x');
                uint w, h;
                if (wh.Length == 2 && uint.TryParse(wh[0], out w) && uint.TryParse(new string(wh[1].TakeWhile(char.IsDigit).ToArray()), out h))
                {
                    r["ScreenWidth"] = w;
                    r["ScreenHeight"] = h;
                }
                r["Availability"] = (ushort)3;
                r["Status"] = "OK";
                rows.Add(r);
            }
            return rows;
        }

        /// <summary>Input devices whose handlers include the given one (leds: keyboards, mouse: pointers).</summary>
        private static List<Row> InputDevices(string handler)
        {
            var rows = new List<Row>();
            foreach (string block in (Read("/proc/bus/input/devices") ?? "").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                string name = null, sysfs = null, handlers = "", bus = null;
                foreach (string line in block.Split('\n'))
                {
                    if (line.StartsWith("N: Name=")) name = line.Substring(8).Trim('"');
                    else if (line.StartsWith("S: Sysfs=")) sysfs = line.Substring(9);
                    else if (line.StartsWith("H: Handlers=")) handlers = line.Substring(12);
                    else if (line.StartsWith("I: ")) bus = line.Split(' ').FirstOrDefault(f => f.StartsWith("Bus="))?.Substring(4);
                }
                if (!handlers.Split(' ').Any(h => h.StartsWith(handler))) continue;
                var r = new Row();
                r["Name"] = name;
                r["DeviceID"] = sysfs;
                r["Status"] = "OK";
                if (handler == "mouse")
                {
                    r["HardwareType"] = name;
                    if (bus == "0003") r["DeviceInterface"] = (ushort)162;      // USB
                    else if (bus == "0011") r["DeviceInterface"] = (ushort)4;   // PS/2
                }
                rows.Add(r);
            }
            return rows;
        }

        private static List<Row> SoundCards()
        {
            var rows = new List<Row>();
            foreach (string line in (Read("/proc/asound/cards") ?? "").Split('\n'))
            {
                int colon = line.IndexOf("]: ");
                int num;
                if (colon < 0 || !int.TryParse(line.Substring(0, line.IndexOf('[')).Trim(), out num)) continue;
                string desc = line.Substring(colon + 3);
                int dash = desc.IndexOf(" - ");
                var r = new Row();
                r["DeviceID"] = "card" + num;
                r["ProductName"] = dash >= 0 ? desc.Substring(dash + 3) : desc;
                r["Status"] = "OK";
                rows.Add(r);
            }
            return rows;
        }

        private static List<Row> SerialPorts()
        {
            var rows = new List<Row>();
            foreach (string tty in Dirs("/sys/class/tty", "ttyS*").OrderBy(t => int.Parse(Path.GetFileName(t).Substring(4))))
            {
                if ((Num(tty + "/type") ?? 0) == 0) continue; // no UART behind it
                int n = int.Parse(Path.GetFileName(tty).Substring(4));
                var r = new Row();
                r["DeviceID"] = "COM" + (n + 1);
                r["Name"] = Path.GetFileName(tty);
                long? clk = Num(tty + "/uartclk");
                if (clk > 0) r["MaxBaudRate"] = (uint)(clk.Value / 16);
                r["ProviderType"] = "RS232 Serial Port";
                r["Status"] = "OK";
                rows.Add(r);
            }
            return rows;
        }

        private static List<Row> ParallelPorts()
        {
            var rows = new List<Row>();
            foreach (string p in Dirs("/proc/sys/dev/parport", "parport*"))
            {
                int n;
                if (!int.TryParse(Path.GetFileName(p).Substring(7), out n)) continue;
                rows.Add(new Row { { "DeviceID", "LPT" + (n + 1) }, { "Name", Path.GetFileName(p) }, { "Status", "OK" } });
            }
            return rows;
        }

        private static List<Row> Fans()
        {
            var rows = new List<Row>();
            foreach (string hw in Dirs("/sys/class/hwmon", "hwmon*"))
                foreach (string fan in Dirs(hw, "fan*_input"))
                {
                    string n = Path.GetFileName(fan).Replace("_input", "");
                    var r = new Row();
                    r["DeviceID"] = Path.GetFileName(hw) + "/" + n;
                    r["Name"] = (Read(hw + "/name") ?? Path.GetFileName(hw)) + " " + n;
                    r["ActiveCooling"] = true;
                    r["VariableSpeed"] = File.Exists(hw + "/pwm" + n.Substring(3)) || File.Exists(hw + "/" + n + "_target");
                    r["Status"] = "OK";
                    rows.Add(r);
                }
            return rows;
        }

        private static List<Row> Batteries()
        {
            var rows = new List<Row>();
            foreach (string ps in Dirs("/sys/class/power_supply", "*"))
            {
                if (Read(ps + "/type") != "Battery" || Read(ps + "/scope") == "Device") continue;
                var r = new Row();
                r["Name"] = Read(ps + "/model_name") ?? Path.GetFileName(ps);
                r["DeviceID"] = (Read(ps + "/serial_number") ?? "") + (Read(ps + "/manufacturer") ?? "") + (Read(ps + "/model_name") ?? Path.GetFileName(ps));
                long? cap = Num(ps + "/capacity");
                if (cap.HasValue) r["EstimatedChargeRemaining"] = (ushort)cap.Value;
                string status = Read(ps + "/status");
                r["BatteryStatus"] = (ushort)(status == "Discharging" ? 1 : status == "Full" ? 3 : status == "Charging" ? 6 : 2);
                switch (Read(ps + "/technology"))
                {
                    case "NiCd": r["Chemistry"] = (ushort)4; break;
                    case "NiMH": r["Chemistry"] = (ushort)5; break;
                    case "Li-ion": r["Chemistry"] = (ushort)6; break;
                    case "Li-poly": r["Chemistry"] = (ushort)8; break;
                    default: r["Chemistry"] = (ushort)2; break;
                }
                long? design = Num(ps + "/energy_full_design"), full = Num(ps + "/energy_full"), volt = Num(ps + "/voltage_min_design");
                long? now = Num(ps + "/energy_now"), power = Num(ps + "/power_now");
                if (design.HasValue) r["DesignCapacity"] = (uint)(design.Value / 1000);
                if (full.HasValue) r["FullChargeCapacity"] = (uint)(full.Value / 1000);
                if (volt.HasValue) r["DesignVoltage"] = (ulong)(volt.Value / 1000);
                if (status == "Discharging" && now.HasValue && power > 0) r["EstimatedRunTime"] = (uint)(now.Value * 60 / power.Value);
                r["Status"] = "OK";
                rows.Add(r);
            }
            return rows;
        }

        // ---- printers (CUPS, where lpstat is installed) ----
        private static List<Row> Printers(bool config)
        {
            var rows = new List<Row>();
            string states = Run("lpstat", "-p");
            if (states == null) return rows;
            string devices = Run("lpstat", "-v") ?? "";
            string def = (Run("lpstat", "-d") ?? "").Split(':').Skip(1).FirstOrDefault()?.Trim();
            foreach (string line in states.Split('\n'))
            {
                if (!line.StartsWith("printer ")) continue;
                string name = line.Split(' ')[1];
                var opts = new Dictionary<string, string>();
                foreach (string o in (Run("lpoptions", "-p " + name) ?? "").Split(' '))
                {
                    int eq = o.IndexOf('=');
                    if (eq > 0) opts[o.Substring(0, eq)] = o.Substring(eq + 1).Trim('\'', '\n');
                }
                var r = new Row();
                r["Name"] = name;
                if (config)
                {
                    r["PaperSize"] = Get(opts, "media");
                    if (Get(opts, "sides") != null) r["Duplex"] = Get(opts, "sides") != "one-sided";
                    string color = Get(opts, "print-color-mode");
                    if (color != null) r["Color"] = (uint)(color == "monochrome" ? 1 : 2);
                    rows.Add(r);
                    continue;
                }
                string uri = devices.Split('\n').Where(d => d.StartsWith("device for " + name + ":")).Select(d => d.Substring(d.IndexOf(':') + 1).Trim()).FirstOrDefault();
                bool network = uri != null && new[] { "ipp", "ipps", "http", "https", "lpd", "socket", "smb", "dnssd" }.Contains(uri.Split(':')[0]);
                r["DeviceID"] = name;
                r["PortName"] = uri;
                r["Network"] = network;
                r["DriverName"] = Get(opts, "printer-make-and-model");
                r["Attributes"] = (uint)((name == def ? 0x4 : 0) | (network ? 0x10 : 0x40));
                r["PrinterStatus"] = (ushort)(line.Contains(" disabled") ? 7 : line.Contains("now printing") ? 4 : 3);
                rows.Add(r);
            }
            return rows;
        }
    }
}
