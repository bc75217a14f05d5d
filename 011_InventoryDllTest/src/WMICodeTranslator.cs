using System;
using System.Globalization;

namespace InventoryDllTest
{
    /// <summary>
    /// Turns the numeric codes that WMI reports into the text WMI's class documentation gives for
    /// them. A code the documentation does not list comes back as its number.
    /// </summary>
    internal static class WMICodeTranslator
    {
        private static string Lookup(string[] names, long code, int first)
        {
            long i = code - first;
            if (i >= 0 && i < names.Length && names[i] != null) return names[i];
            return code.ToString(CultureInfo.InvariantCulture);
        }

        private static readonly string[] _availability = { "Other", "Unknown", "Running/Full Power", "Warning",
            "In Test", "Not Applicable", "Power Off", "Off Line", "Off Duty", "Degraded", "Not Installed",
            "Install Error", "Power Save - Unknown", "Power Save - Low Power Mode", "Power Save - Standby",
            "Power Cycle", "Power Save - Warning", "Paused", "Not Ready", "Not Configured", "Quiesced" };
        public static string TranslateAvailability(ushort code) { return Lookup(_availability, code, 1); }

        public static string TranslateDomainRole(ushort code)
        {
            return Lookup(new[] { "Standalone Workstation", "Member Workstation", "Standalone Server",
                "Member Server", "Backup Domain Controller", "Primary Domain Controller" }, code, 0);
        }

        public static string TranslatePowerState(ushort code)
        {
            return Lookup(new[] { "Unknown", "Full Power", "Power Save - Low Power Mode", "Power Save - Standby",
                "Power Save - Unknown", "Power Cycle", "Power Off", "Power Save - Warning",
                "Power Save - Hibernate", "Power Save - Soft Off" }, code, 0);
        }

        // Win32_ComputerSystem's PowerSupplyState and ThermalState share these values.
        public static string TranslatePowerSupplyState(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "Safe", "Warning", "Critical", "Non-recoverable" }, code, 1);
        }

        public static string TranslateWakeUp(ushort code)
        {
            return Lookup(new[] { "Reserved", "Other", "Unknown", "APM Timer", "Modem Ring", "LAN Remote",
                "Power Switch", "PCI PME#", "AC Power Restored" }, code, 0);
        }

        public static string TranslateMemoryFormFactor(ushort code)
        {
            return Lookup(new[] { "Unknown", "Other", "SIP", "DIP", "ZIP", "SOJ", "Proprietary", "SIMM", "DIMM",
                "TSOP", "PGA", "RIMM", "SODIMM", "SRIMM", "SMD", "SSMP", "QFP", "TQFP", "SOIC", "LCC", "PLCC",
                "BGA", "FPBGA", "LGA" }, code, 0);
        }

        public static string TranslateMemoryType(ushort code)
        {
            return Lookup(new[] { "Unknown", "Other", "DRAM", "Synchronous DRAM", "Cache DRAM", "EDO", "EDRAM",
                "VRAM", "SRAM", "RAM", "ROM", "Flash", "EEPROM", "FEPROM", "EPROM", "CDRAM", "3DRAM", "SDRAM",
                "SGRAM", "RDRAM", "DDR", "DDR2", "DDR2 FB-DIMM", null, "DDR3", "FBD2" }, code, 0);
        }

        public static string TranslateNetConnectionStatus(ushort code)
        {
            return Lookup(new[] { "Disconnected", "Connecting", "Connected", "Disconnecting",
                "Hardware not present", "Hardware disabled", "Hardware malfunction", "Media disconnected",
                "Authenticating", "Authentication succeeded", "Authentication failed", "Invalid address",
                "Credentials required" }, code, 0);
        }

        public static string TranslateApplicationBoost(byte code)
        {
            return Lookup(new[] { "None", "Minimum", "Maximum" }, code, 0);
        }

        /// <summary>OSLanguage is a language identifier (LCID), named here as the framework names it.</summary>
        public static string TranslateOSLanguage(uint code)
        {
            try { return new CultureInfo((int)code).EnglishName; }
            catch (ArgumentException) { return code.ToString(CultureInfo.InvariantCulture); }
        }

        public static string TranslateOSType(ushort code)
        {
            return Lookup(new[] { "Unknown", "Other", "MACOS", "ATTUNIX", "DGUX", "DECNT", "Digital Unix",
                "OpenVMS", "HPUX", "AIX", "MVS", "OS400", "OS/2", "JavaVM", "MSDOS", "WIN3x", "WIN95", "WIN98",
                "WINNT", "WINCE", "NCR3000", "NetWare", "OSF", "DC/OS", "Reliant UNIX", "SCO UnixWare",
                "SCO OpenServer", "Sequent", "IRIX", "Solaris", "SunOS", "U6000", "ASERIES", "TandemNSK",
                "TandemNT", "BS2000", "LINUX", "Lynx", "XENIX", "VM/ESA", "Interactive UNIX", "BSDUNIX",
                "FreeBSD", "NetBSD", "GNU Hurd", "OS9", "MACH Kernel", "Inferno", "QNX", "EPOC", "IxWorks",
                "VxWorks", "MiNT", "BeOS", "HP MPE", "NextStep", "PalmPilot", "Rhapsody", "Windows 2000",
                "Dedicated", "OS/390", "VSE", "TPF" }, code, 0);
        }

        public static string TranslateAnswerMode(ushort code)
        {
            return Lookup(new[] { "Unknown", "Other", "Disabled", "Manual Answer", "Auto Answer",
                "Auto Answer with Call-Back" }, code, 0);
        }

        public static string TranslateDialTone(ushort code)
        {
            return Lookup(new[] { "Unknown", "Tone", "Pulse" }, code, 0);
        }

        /// <summary>PortSubClass is a string code: 0x00 parallel port, 0x01 serial port, 0x02 modem.</summary>
        public static string TranslateModemPort(string code)
        {
            int n;
            string s = code.Trim();
            if (s.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? int.TryParse(s.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out n)
                : int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out n))
            {
                if (n >= 0 && n <= 2) return new[] { "Parallel Port", "Serial Port", "Modem" }[n];
            }
            return code;
        }

        public static string TranslateMouseInterface(ushort code)
        {
            switch (code)
            {
                case 160: return "Bus mouse DB-9";
                case 161: return "Bus mouse micro-DIN";
                case 162: return "USB";
            }
            return Lookup(new[] { "Other", "Unknown", "Serial", "PS/2", "Infrared", "HP-HIL", "Bus mouse",
                "ADB (Apple Desktop Bus)" }, code, 1);
        }

        public static string TranslateMouseType(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "Mouse", "Track Ball", "Track Point", "Glide Point",
                "Touch Pad", "Touch Screen", "Mouse - Optical Sensor" }, code, 1);
        }

        public static string TranslatePrinterStatus(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "Idle", "Printing", "Warmup", "Stopped Printing", "Offline" }, code, 1);
        }

        public static string TranslatePrintColour(uint code) { return Lookup(new[] { "Monochrome", "Color" }, code, 1); }

        public static string TranslateDitherType(uint code)
        {
            return Lookup(new[] { "No Dithering", "Coarse Brush", "Fine Brush", "Line Art", "Greyscale" }, code, 1);
        }

        public static string TranslatePrintIcmIntent(uint code)
        {
            return Lookup(new[] { "Saturation", "Contrast", "Exact Color" }, code, 1);
        }

        public static string TranslatePrintIcmMethod(uint code)
        {
            return Lookup(new[] { "Disabled", "Windows", "Device Driver", "Device" }, code, 1);
        }

        public static string TranslatePrintMediaType(uint code)
        {
            return Lookup(new[] { "Standard", "Transparency", "Glossy" }, code, 1);
        }

        public static string TranslatePrintOrientation(uint code) { return Lookup(new[] { "Portrait", "Landscape" }, code, 1); }

        public static string TranslatePrintTrueTypeOption(uint code)
        {
            return Lookup(new[] { "Bitmap", "Download", "Substitute" }, code, 1);
        }

        public static string TranslateProcessorArchitecture(ushort code)
        {
            return Lookup(new[] { "x86", "MIPS", "Alpha", "PowerPC", null, "ARM", "ia64", null, null, "x64",
                null, null, "ARM64" }, code, 0);
        }

        public static string TranslateProcessorStatus(ushort code)
        {
            return Lookup(new[] { "Unknown", "CPU Enabled", "CPU Disabled by User via BIOS Setup",
                "CPU Disabled By BIOS (POST Error)", "CPU is Idle", "Reserved", "Reserved", "Other" }, code, 0);
        }

        public static string TranslateProcessorType(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "Central Processor", "Math Processor", "DSP Processor",
                "Video Processor" }, code, 1);
        }

        public static string TranslateProcessorFamily(ushort code)
        {
            switch (code)
            {
                case 178: return "Pentium 4";
                case 179: return "Intel Xeon";
                case 181: return "Intel Xeon processor MP";
                case 182: return "AMD Athlon XP Family";
                case 183: return "AMD Athlon MP Family";
                case 184: return "Intel Itanium 2";
                case 185: return "Intel Pentium M processor";
                case 190: return "K7";
                case 198: return "Intel Core i7-2760QM";
                case 200: return "IBM390 Family";
                case 254: return "Available for assignment";
                case 260: return "SH-3";
                case 261: return "SH-4";
                case 280: return "ARM";
                case 281: return "StrongARM";
                case 300: return "6x86";
                case 301: return "MediaGX";
                case 302: return "MII";
                case 320: return "WinChip";
                case 350: return "DSP";
                case 500: return "Video Processor";
            }
            return Lookup(new[] { "Other", "Unknown", "8086", "80286", "Intel386 Processor", "Intel486 Processor",
                "8087", "80287", "80387", "80487", "Pentium Brand", "Pentium Pro", "Pentium II",
                "Pentium Processor with MMX Technology", "Celeron", "Pentium II Xeon", "Pentium III", "M1 Family",
                "M2 Family", null, null, null, null, "AMD Duron Processor Family", "K5 Family", "K6 Family",
                "K6-2", "K6-3", "AMD Athlon Processor Family", "AMD2900 Family", "K6-2+", "Power PC Family",
                "Power PC 601", "Power PC 603", "Power PC 603+", "Power PC 604", "Power PC 620", "Power PC X704",
                "Power PC 750" }, code, 1);
        }

        public static string TranslateProtocolSupported(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "EISA", "ISA", "PCI", "ATA/ATAPI", "Flexible Diskette",
                "1496", "SCSI Parallel Interface", "SCSI Fibre Channel Protocol", "SCSI Serial Bus Protocol",
                "SCSI Serial Bus Protocol-2 (1394)", "SCSI Serial Storage Architecture", "VESA", "PCMCIA",
                "Universal Serial Bus", "Parallel Protocol", "ESCON", "Diagnostic", "I2C", "Power", "HIPPI",
                "MultiBus", "VME", "IPI", "IEEE-488", "RS232", "IEEE 802.3 10BASE5", "IEEE 802.3 10BASE2",
                "IEEE 802.3 1BASE5", "IEEE 802.3 10BROAD36", "IEEE 802.3 100BASEVG", "IEEE 802.5 Token-Ring",
                "ANSI X3T9.5 FDDI", "MCA", "ESDI", "IDE", "CMD", "ST506", "DSSI", "QIC2", "Enhanced ATA/IDE",
                "AGP", "TWIRP (two-way infrared)", "FIR (fast infrared)", "SIR (serial infrared)", "IrBus" }, code, 1);
        }

        public static string TranslateScsiProtectionManagement(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "Unprotected", "Protected",
                "Protected through SCC (SCSI-3 Controller Command)",
                "Protected through SCC-2 (SCSI-3 Controller Command)" }, code, 1);
        }

        public static string TranslateVideoArchitecture(ushort code)
        {
            if (code == 160) return "PC-98";
            return Lookup(new[] { "Other", "Unknown", "CGA", "EGA", "VGA", "SVGA", "MDA", "HGC", "MCGA", "8514A",
                "XGA", "Linear Frame Buffer" }, code, 1);
        }

        public static string TranslateVideoMemoryType(ushort code)
        {
            return Lookup(new[] { "Other", "Unknown", "VRAM", "DRAM", "SRAM", "WRAM", "EDO RAM",
                "Burst Synchronous DRAM", "Pipelined Burst SRAM", "CDRAM", "3DRAM", "SDRAM", "SGRAM" }, code, 1);
        }

        /// <summary>
        /// BIOSCharacteristics codes 4 (ISA) to 39 (Smart Battery) in the order of
        /// EInventoryItem_BIOS from ISASUPPORT on, so the names are those SetSingleInfo takes back;
        /// other codes are NONE.
        /// </summary>
        public static EInventoryItem_BIOS TranslateBiosFeats(ushort code)
        {
            int i = code - 4 + (int)EInventoryItem_BIOS.ISASUPPORT;
            if (code < 4 || i > (int)EInventoryItem_BIOS.SMARTBATTERYSUPPORT) return EInventoryItem_BIOS.NONE;
            return (EInventoryItem_BIOS)i;
        }

        /// <summary>
        /// A WMI date yyyymmddHHMMSS.mmmmmmsUUU (UUU: minutes from UTC) as a local date and time;
        /// text that is not such a date comes back as it is.
        /// </summary>
        public static string TranslateDate(string wmiDate)
        {
            DateTime t;
            int offset;
            if (wmiDate.Length < 25
                || !DateTime.TryParseExact(wmiDate.Substring(0, 21), "yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture,
                    DateTimeStyles.None, out t)
                || !int.TryParse(wmiDate.Substring(22, 3), NumberStyles.None, CultureInfo.InvariantCulture, out offset)
                || (wmiDate[21] != '+' && wmiDate[21] != '-'))
                return wmiDate;
            if (wmiDate[21] == '-') offset = -offset;
            DateTime utc = DateTime.SpecifyKind(t.AddMinutes(-offset), DateTimeKind.Utc);
            return utc.ToLocalTime().ToString();
        }
    }
}
