// Stand-in for the Windows service manager (System.ServiceProcess): only what 006's clsServiceControl uses.
// A service is a command registered in a plain table, one line NAME<TAB>COMMAND, in the file named by the
// environment variable SERVICE_TABLE (default ~/.services/services). Start runs the command with
// /bin/sh -c as the leader of a session of its own and writes its pid to NAME.pid beside the table (its
// output goes to NAME.log there); the service is Running while that process lives; Stop ends its process group.
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1,
        StartPending = 2,
        Running = 4,
    }

    public class TimeoutException : SystemException
    {
        public TimeoutException(string message) : base(message) { }
    }

    public class ServiceController
    {
        [DllImport("libc")]
        static extern int kill(int pid, int sig);

        readonly string name;

        public ServiceController(string name) { this.name = name; }

        static string Table =>
            Environment.GetEnvironmentVariable("SERVICE_TABLE") is string t && t != "" ? t
            : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".services", "services");

        string PidFile => Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Table)), name + ".pid");

        // The service's command; InvalidOperationException when the table does not hold the name.
        string Command()
        {
            if (File.Exists(Table))
                foreach (var line in File.ReadAllLines(Table))
                {
                    var tab = line.IndexOf('\t');
                    if (tab > 0 && string.Equals(line.Substring(0, tab), name, StringComparison.OrdinalIgnoreCase))
                        return line.Substring(tab + 1);
                }
            throw new InvalidOperationException("Service " + name + " was not found on computer '.'.");
        }

        // The pid of the service's process while it lives (not a zombie, still its session's leader), else 0.
        int LivePid()
        {
            int pid;
            if (!File.Exists(PidFile) || !int.TryParse(File.ReadAllText(PidFile).Trim(), out pid)) return 0;
            string stat;
            try { stat = File.ReadAllText("/proc/" + pid + "/stat"); } catch (IOException) { return 0; }
            var f = stat.Substring(stat.LastIndexOf(')') + 2).Split(' ');   // state ppid pgrp session ...
            return f[0] != "Z" && f[3] == pid.ToString() ? pid : 0;
        }

        public ServiceControllerStatus Status
        {
            get
            {
                Command();
                return LivePid() != 0 ? ServiceControllerStatus.Running : ServiceControllerStatus.Stopped;
            }
        }

        public void Start()
        {
            var command = Command();
            if (LivePid() != 0)
                throw new InvalidOperationException("Cannot start service " + name + " on computer '.': an instance of the service is already running.");
            var psi = new ProcessStartInfo("setsid", "/bin/sh -c 'exec </dev/null >>\"$SERVICE_LOG\" 2>&1; eval \"$SERVICE_COMMAND\"'") { UseShellExecute = false };
            psi.EnvironmentVariables["SERVICE_COMMAND"] = command;
            psi.EnvironmentVariables["SERVICE_LOG"] = Path.ChangeExtension(PidFile, ".log");
            using (var p = Process.Start(psi))
                File.WriteAllText(PidFile, p.Id + "\n");
        }

        public void Stop()
        {
            Command();
            var pid = LivePid();
            if (pid == 0)
                throw new InvalidOperationException("Cannot stop service " + name + " on computer '.': the service has not been started.");
            kill(-pid, 15);   // SIGTERM to the service's process group
        }

        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            var end = DateTime.UtcNow + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.UtcNow >= end)
                    throw new TimeoutException("Time out has expired and the operation has not been completed.");
                Thread.Sleep(250);
            }
        }

        public void Close() { }
    }
}
