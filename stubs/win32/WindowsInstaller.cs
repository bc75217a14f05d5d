// Stand-in for the Windows Installer automation object (ProgId "WindowsInstaller.Installer"), which
// has no COM server here: CreateObject finds this class by its ProgId. It reads an .msi's tables with
// msitools' `msiinfo export` (Debian package msitools); only the members the project calls:
// Installer.OpenDatabase, Database.OpenView, View.Execute / Fetch / Close, Record.StringData.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace WindowsInstaller
{
    [ComVisible(true), ProgId("WindowsInstaller.Installer")]
    public class Installer
    {
        public Database OpenDatabase(string databasePath, object openMode)
        {
            return new Database(databasePath);
        }
    }

    public class Database
    {
        readonly string path;
        internal Database(string path) { this.path = path; }

        public View OpenView(string sql) { return new View(path, sql); }

        // The rows of a table as msiinfo exports them (tab-separated: names, types, keys, then rows).
        internal static List<string[]> Export(string path, string table, out string[] columns)
        {
            var psi = new ProcessStartInfo("msiinfo", "export \"" + path.Replace("\"", "\\\"") + "\" " + table)
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            using (var p = Process.Start(psi))
            {
                string text = p.StandardOutput.ReadToEnd();
                string err = p.StandardError.ReadToEnd();
                p.WaitForExit();
                if (p.ExitCode != 0) throw new COMException("OpenView,Sql: " + err.Trim(), unchecked((int)0x80004005));
                string[] lines = text.Replace("\r\n", "\n").Split('\n');
                columns = lines[0].Split('\t');
                var rows = new List<string[]>();
                for (int i = 3; i < lines.Length; i++)
                    if (lines[i].Length > 0) rows.Add(lines[i].Split('\t'));
                return rows;
            }
        }
    }

    public class View
    {
        static readonly Regex Select = new Regex(
            @"^\s*SELECT\s+(?<cols>.+?)\s+FROM\s+`?(?<table>\w+)`?(\s+WHERE\s+(?<where>.+?))?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);
        static readonly Regex Condition = new Regex(@"^\s*`?(?<col>\w+)`?\s*=\s*'(?<val>[^']*)'\s*$");

        readonly string path, sql;
        List<string[]> rows;
        int next;

        internal View(string path, string sql)
        {
            if (!Select.IsMatch(sql)) throw new COMException("OpenView,Sql", unchecked((int)0x80004005));
            this.path = path;
            this.sql = sql;
        }

        public void Execute(object parameters = null)
        {
            Match m = Select.Match(sql);
            string[] columns;
            List<string[]> all = Database.Export(path, m.Groups["table"].Value, out columns);
            var selected = new List<int>();
            foreach (string c in m.Groups["cols"].Value.Split(','))
            {
                string name = c.Trim().Trim('`');
                if (name == "*") for (int i = 0; i < columns.Length; i++) selected.Add(i);
                else selected.Add(IndexOf(columns, name));
            }
            var conditions = new List<KeyValuePair<int, string>>();
            if (m.Groups["where"].Success)
                foreach (string part in Regex.Split(m.Groups["where"].Value, @"\s+AND\s+", RegexOptions.IgnoreCase))
                {
                    Match c = Condition.Match(part);
                    if (!c.Success) throw new COMException("Execute,Params", unchecked((int)0x80004005));
                    conditions.Add(new KeyValuePair<int, string>(IndexOf(columns, c.Groups["col"].Value), c.Groups["val"].Value));
                }
            rows = new List<string[]>();
            foreach (string[] row in all)
            {
                bool keep = true;
                foreach (var c in conditions) keep &= c.Key < row.Length && row[c.Key] == c.Value;
                if (!keep) continue;
                var r = new string[selected.Count];
                for (int i = 0; i < r.Length; i++) r[i] = selected[i] < row.Length ? row[selected[i]] : "";
                rows.Add(r);
            }
            next = 0;
        }

        static int IndexOf(string[] columns, string name)
        {
            int i = Array.IndexOf(columns, name);
            if (i < 0) throw new COMException("OpenView,Sql: unknown column " + name, unchecked((int)0x80004005));
            return i;
        }

        // The next row, or Nothing when there are no more (as the installer's Fetch).
        public Record Fetch()
        {
            if (rows == null || next >= rows.Count) return null;
            return new Record(rows[next++]);
        }

        public void Close() { rows = null; }
    }

    public class Record
    {
        readonly string[] fields;
        internal Record(string[] fields) { this.fields = fields; }

        // Fields count from 1; a field past the end is empty.
        public string StringData(int field)
        {
            return field >= 1 && field <= fields.Length ? fields[field - 1] : "";
        }
    }
}
