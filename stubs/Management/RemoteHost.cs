// Stand-in for WMI (System.Management) on a remote machine, \\host\root\CIMV2: the scope connects only
// when the host resolves and answers a ping. Win32_Product.Install finds the package on that host's
// drive where the admin-share copy put it (C:\x.msi lies at /host/c$/x.msi, where Mono puts
// \\host\c$\x.msi under MONO_IOMAP=all; a UNC location \\server\share\x.msi at /server/share/x.msi),
// checks it is an MSI (compound-file signature, Property table read with msitools' msiinfo) and records
// the product as installed on that host for this process. Win32_Product queries list what was installed
// and Uninstall removes it. Return codes are Windows Installer's: 1619 package not found, 1620 not a
// valid package, 1603 the product (same ProductCode) is already installed there, 1605 not installed.
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using Row = System.Collections.Generic.Dictionary<string, object>;

namespace System.Management
{
    internal static class RemoteHost
    {
        private static readonly Dictionary<string, List<Row>> Installed = new Dictionary<string, List<Row>>(StringComparer.OrdinalIgnoreCase);
        private static readonly string[] ProductProperties = { "Caption", "IdentifyingNumber", "InstallDate", "Name", "PackageName", "Vendor", "Version" };

        /// <summary>Throws as DCOM does when the machine cannot be reached.</summary>
        public static void Reach(string host)
        {
            bool ok = false;
            try
            {
                foreach (IPAddress a in Dns.GetHostAddresses(host))
                    using (var p = new Ping())
                        if (p.Send(a, 3000).Status == IPStatus.Success) { ok = true; break; }
            }
            catch { }
            if (!ok) throw new COMException("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)", unchecked((int)0x800706BA));
        }

        public static IEnumerable<Row> Instances(string host, string className)
        {
            if (!string.Equals(className, "Win32_Product", StringComparison.OrdinalIgnoreCase))
                return LocalMachine.Instances(className) == null ? null : new List<Row>();
            lock (Installed)
            {
                List<Row> list;
                return Installed.TryGetValue(host, out list) ? list.Select(r => new Row(r)).ToList() : new List<Row>();
            }
        }

        public static ManagementBaseObject MethodParameters(string className, string method)
        {
            if (!string.Equals(className, "Win32_Product", StringComparison.OrdinalIgnoreCase))
                throw new ManagementException(ManagementStatus.NotFound, "Not found");
            if (!string.Equals(method, "Install", StringComparison.OrdinalIgnoreCase))
                throw new ManagementException(ManagementStatus.InvalidMethod, "Invalid method");
            return new ManagementBaseObject("__PARAMETERS", new Row { { "PackageLocation", null }, { "Options", null }, { "AllUsers", null } });
        }

        public static ManagementBaseObject Invoke(ManagementObject target, string method, ManagementBaseObject inParams)
        {
            ManagementScope scope = target.Scope;
            if (scope == null || scope.IsLocal || !string.Equals(target.ClassName, "Win32_Product", StringComparison.OrdinalIgnoreCase))
                throw new ManagementException(ManagementStatus.NotFound, "Not found");
            string host = scope.Path.Server;
            uint code;
            if (string.Equals(method, "Install", StringComparison.OrdinalIgnoreCase) && inParams != null)
                code = Install(host, Convert.ToString(inParams["PackageLocation"]));
            else if (string.Equals(method, "Uninstall", StringComparison.OrdinalIgnoreCase) && target.Values.ContainsKey("IdentifyingNumber"))
                code = Uninstall(host, Convert.ToString(target["IdentifyingNumber"]));
            else
                throw new ManagementException(ManagementStatus.InvalidMethod, "Invalid method");
            return new ManagementBaseObject("__PARAMETERS", new Row { { "ReturnValue", code } });
        }

        /// <summary>Where a package location given on the host lies on this machine.</summary>
        private static string LocalPath(string host, string location)
        {
            if (location.StartsWith(@"\\")) return "/" + location.Substring(2).Replace('\\', '/');
            if (location.Length > 2 && char.IsLetter(location[0]) && location[1] == ':')
                return "/" + host + "/" + char.ToLowerInvariant(location[0]) + "$/" + location.Substring(2).TrimStart('\\', '/').Replace('\\', '/');
            return null;
        }

        private static uint Install(string host, string location)
        {
            string path = LocalPath(host, location ?? "");
            if (path == null || !File.Exists(path)) return 1619;
            byte[] sig = new byte[8];
            using (var f = File.OpenRead(path))
                if (f.Read(sig, 0, 8) < 8 || !sig.SequenceEqual(new byte[] { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 })) return 1620;
            Dictionary<string, string> props = PropertyTable(path);
            string code;
            if (props == null || !props.TryGetValue("ProductCode", out code)) return 1620;
            lock (Installed)
            {
                List<Row> list;
                if (!Installed.TryGetValue(host, out list)) Installed[host] = list = new List<Row>();
                if (list.Any(r => string.Equals((string)r["IdentifyingNumber"], code, StringComparison.OrdinalIgnoreCase))) return 1603;
                string name;
                props.TryGetValue("ProductName", out name);
                var row = ProductProperties.ToDictionary(p => p, p => (object)null);
                row["Name"] = row["Caption"] = name;
                row["IdentifyingNumber"] = code;
                row["Version"] = props.ContainsKey("ProductVersion") ? props["ProductVersion"] : null;
                row["Vendor"] = props.ContainsKey("Manufacturer") ? props["Manufacturer"] : null;
                row["InstallDate"] = DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
                row["PackageName"] = Path.GetFileName(path);
                list.Add(row);
            }
            return 0;
        }

        private static uint Uninstall(string host, string productCode)
        {
            lock (Installed)
            {
                List<Row> list;
                if (!Installed.TryGetValue(host, out list)) return 1605;
                int removed = list.RemoveAll(r => string.Equals((string)r["IdentifyingNumber"], productCode, StringComparison.OrdinalIgnoreCase));
                return removed > 0 ? 0u : 1605u;
            }
        }

        /// <summary>The package's Property table (msiinfo export PKG Property), or null when it cannot be read.</summary>
        private static Dictionary<string, string> PropertyTable(string path)
        {
            try
            {
                var psi = new ProcessStartInfo("msiinfo", "export \"" + path + "\" Property")
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
                using (Process p = Process.Start(psi))
                {
                    string text = p.StandardOutput.ReadToEnd();
                    p.WaitForExit();
                    if (p.ExitCode != 0) return null;
                    var d = new Dictionary<string, string>();
                    foreach (string line in text.Split('\n').Skip(3))
                    {
                        int tab = line.IndexOf('\t');
                        if (tab > 0) d[line.Substring(0, tab)] = line.Substring(tab + 1).TrimEnd('\r');
                    }
                    return d;
                }
            }
            catch { return null; }
        }
    }
}
