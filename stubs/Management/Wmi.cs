// Stand-in for WMI (System.Management): the types and members that 005, 006 and 011 call.
// Local scopes answer from this machine's own facts (LocalMachine.cs); a remote scope
// \\host\root\CIMV2 stands in for that machine's Win32_Product (RemoteHost.cs).
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace System.Management
{
    public enum ManagementStatus
    {
        NoError = 0,
        NotFound = unchecked((int)0x80041002),
        InvalidParameter = unchecked((int)0x80041008),
        InvalidClass = unchecked((int)0x80041010),
        InvalidQuery = unchecked((int)0x80041017),
        InvalidMethod = unchecked((int)0x8004102E),
    }

    public class ManagementException : SystemException
    {
        private readonly ManagementStatus _code;
        internal ManagementException(ManagementStatus code, string message) : base(message) { _code = code; }
        public ManagementStatus ErrorCode { get { return _code; } }
    }

    public class ConnectionOptions
    {
        public string Username { get; set; }
        public string Password { get; set; }
    }

    public class ObjectGetOptions { }

    public class InvokeMethodOptions { }

    public class EnumerationOptions
    {
        public bool ReturnImmediately { get; set; } = true;
        public bool Rewindable { get; set; } = true;
    }

    /// <summary>A WMI path: [\\server\namespace][:]Class[.key=value].</summary>
    public class ManagementPath
    {
        public ManagementPath(string path)
        {
            Path = path ?? "";
            string p = Path;
            if (p.StartsWith(@"\\"))
            {
                int slash = p.IndexOf('\\', 2);
                Server = slash < 0 ? p.Substring(2) : p.Substring(2, slash - 2);
            }
            int colon = p.IndexOf(':');
            string cls = colon >= 0 ? p.Substring(colon + 1) : (p.Contains(@"\") ? "" : p);
            int dot = cls.IndexOf('.');
            ClassName = dot >= 0 ? cls.Substring(0, dot) : cls;
        }
        public string Path { get; }
        public string Server { get; }
        public string ClassName { get; }
    }

    public class ManagementScope
    {
        private bool _connected;
        public ManagementScope() : this(@"\\.\root\cimv2", null) { }
        public ManagementScope(string path) : this(path, null) { }
        public ManagementScope(string path, ConnectionOptions options)
        {
            Path = new ManagementPath(path);
            Options = options ?? new ConnectionOptions();
        }
        public ManagementPath Path { get; }
        public ConnectionOptions Options { get; }
        public bool IsConnected { get { return _connected; } }

        internal bool IsLocal
        {
            get { return string.IsNullOrEmpty(Path.Server) || Path.Server == "."; }
        }

        /// <summary>A remote scope connects only when its host resolves and answers a ping.</summary>
        public void Connect()
        {
            if (!IsLocal) RemoteHost.Reach(Path.Server);
            _connected = true;
        }

        internal void EnsureConnected() { if (!_connected) Connect(); }
    }

    public class ObjectQuery
    {
        public ObjectQuery(string query) { QueryString = query; }
        public virtual string QueryString { get; set; }
    }

    public class SelectQuery : ObjectQuery
    {
        public SelectQuery(string className, string condition)
            : base("select * from " + className + (string.IsNullOrEmpty(condition) ? "" : " where " + condition)) { }
    }

    public class PropertyData
    {
        internal PropertyData(string name, object value) { Name = name; Value = value; }
        public string Name { get; }
        public object Value { get; set; }
    }

    public class PropertyDataCollection : IEnumerable
    {
        private readonly ManagementBaseObject _owner;
        internal PropertyDataCollection(ManagementBaseObject owner) { _owner = owner; }
        public PropertyData this[string propertyName]
        {
            get { return new PropertyData(_owner.Find(propertyName), _owner[propertyName]); }
        }
        public int Count { get { return _owner.Values.Count; } }
        public IEnumerator GetEnumerator()
        {
            foreach (KeyValuePair<string, object> kv in _owner.Values)
                yield return new PropertyData(kv.Key, kv.Value);
        }
    }

    /// <summary>An instance or parameter set: named values, looked up without regard to case.</summary>
    public class ManagementBaseObject : IDisposable
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal string ClassName;

        internal ManagementBaseObject(string className, IDictionary<string, object> values)
        {
            ClassName = className;
            if (values != null) foreach (KeyValuePair<string, object> kv in values) Values[kv.Key] = kv.Value;
        }

        internal string Find(string name)
        {
            foreach (string k in Values.Keys)
                if (string.Equals(k, name, StringComparison.OrdinalIgnoreCase)) return k;
            throw new ManagementException(ManagementStatus.NotFound, "Not found");
        }

        public object this[string propertyName]
        {
            get { return Values[Find(propertyName)]; }
            set { Values[Find(propertyName)] = value; }
        }

        public PropertyDataCollection Properties { get { return new PropertyDataCollection(this); } }

        public void Dispose() { }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal ManagementScope Scope;

        internal ManagementObject(ManagementScope scope, string className, IDictionary<string, object> values)
            : base(className, values) { Scope = scope; }

        public ManagementObject(ManagementScope scope, ManagementPath path, ObjectGetOptions options)
            : base(path.ClassName, null) { Scope = scope; }

        public ManagementBaseObject GetMethodParameters(string methodName)
        {
            return RemoteHost.MethodParameters(ClassName, methodName);
        }

        public ManagementBaseObject InvokeMethod(string methodName, ManagementBaseObject inParameters, InvokeMethodOptions options)
        {
            Scope?.EnsureConnected();
            return RemoteHost.Invoke(this, methodName, inParameters);
        }

        /// <summary>Runs an instance method; returns its ReturnValue.</summary>
        public object InvokeMethod(string methodName, object[] args)
        {
            Scope?.EnsureConnected();
            return RemoteHost.Invoke(this, methodName, null)["ReturnValue"];
        }
    }

    public class ManagementClass : ManagementObject
    {
        public ManagementClass(string path) : this(null, new ManagementPath(path), null) { }
        public ManagementClass(ManagementScope scope, ManagementPath path, ObjectGetOptions options)
            : base(scope, path, options) { }

        public ManagementObjectCollection GetInstances()
        {
            return ManagementObjectSearcher.Run(Scope, ClassName, null);
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        private readonly List<ManagementObject> _items;
        internal ManagementObjectCollection(List<ManagementObject> items) { _items = items; }
        public int Count { get { return _items.Count; } }
        public ManagementObjectEnumerator GetEnumerator() { return new ManagementObjectEnumerator(_items); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
        public void Dispose() { }

        public class ManagementObjectEnumerator : IEnumerator, IDisposable
        {
            private readonly List<ManagementObject> _items;
            private int _i = -1;
            internal ManagementObjectEnumerator(List<ManagementObject> items) { _items = items; }
            public ManagementBaseObject Current { get { return _items[_i]; } }
            object IEnumerator.Current { get { return Current; } }
            public bool MoveNext() { return ++_i < _items.Count; }
            public void Reset() { _i = -1; }
            public void Dispose() { }
        }
    }

    public class ManagementObjectSearcher
    {
        private readonly ManagementScope _scope;
        private readonly ObjectQuery _query;

        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query) : this(scope, query, null) { }
        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query, EnumerationOptions options)
        {
            _scope = scope;
            _query = query;
        }

        private static readonly Regex Wql = new Regex(
            @"^\s*select\s+.+?\s+from\s+(\w+)\s*(?:where\s+(.+?))?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private static readonly Regex Term = new Regex(
            @"^\s*(\w+)\s*=\s*(?:'([^']*)'|""([^""]*)""|(\S+))\s*$");

        /// <summary>Runs the WQL query: select ... from Class [where Prop = value [and ...]].</summary>
        public ManagementObjectCollection Get()
        {
            Match m = Wql.Match(_query?.QueryString ?? "");
            if (!m.Success) throw new ManagementException(ManagementStatus.InvalidQuery, "Invalid query");
            var terms = new List<KeyValuePair<string, string>>();
            if (m.Groups[2].Success)
            {
                foreach (string part in Regex.Split(m.Groups[2].Value, @"\s+and\s+", RegexOptions.IgnoreCase))
                {
                    Match t = Term.Match(part);
                    if (!t.Success) throw new ManagementException(ManagementStatus.InvalidQuery, "Invalid query");
                    string v = t.Groups[2].Success ? t.Groups[2].Value : t.Groups[3].Success ? t.Groups[3].Value : t.Groups[4].Value;
                    terms.Add(new KeyValuePair<string, string>(t.Groups[1].Value, v));
                }
            }
            return Run(_scope, m.Groups[1].Value, terms);
        }

        internal static ManagementObjectCollection Run(ManagementScope scope, string className, List<KeyValuePair<string, string>> terms)
        {
            scope = scope ?? new ManagementScope();
            scope.EnsureConnected();
            IEnumerable<Dictionary<string, object>> rows = scope.IsLocal
                ? LocalMachine.Instances(className)
                : RemoteHost.Instances(scope.Path.Server, className);
            if (rows == null) throw new ManagementException(ManagementStatus.InvalidClass, "Invalid class");
            var list = new List<ManagementObject>();
            foreach (Dictionary<string, object> row in rows)
            {
                var mo = new ManagementObject(scope, className, row);
                bool ok = true;
                if (terms != null)
                    foreach (KeyValuePair<string, string> t in terms)
                    {
                        object v = mo[t.Key];
                        if (v == null || !string.Equals(Convert.ToString(v), t.Value, StringComparison.OrdinalIgnoreCase)) ok = false;
                    }
                if (ok) list.Add(mo);
            }
            return new ManagementObjectCollection(list);
        }
    }
}
