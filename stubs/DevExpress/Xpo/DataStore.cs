// Stand-in for DevExpress XPO data layers and stores: one store per connection string, kept in an XML file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using DevExpress.Xpo.DB;
using DevExpress.Xpo.Metadata;

namespace DevExpress.Xpo.DB {
    public enum AutoCreateOption { DatabaseAndSchema, SchemaOnly, None, SchemaAlreadyExists }

    /// <summary>One stored object: its class, key, deletion mark and member values in text form.</summary>
    public sealed class StoredObject {
        public string Type, Key;
        public bool Deleted;
        public long Version;
        public Dictionary<string, string> Values = new Dictionary<string, string>();
    }

    /// <summary>
    /// The objects of one connection string. A file store is read at first use, read again when another process has
    /// written it (a shared central store), and rewritten at each commit:
    /// &lt;XpoStore&gt; with &lt;Sequence Type Prefix Value/&gt; and &lt;Object Type Key [Deleted="true"]&gt; holding
    /// &lt;Member Name="..."&gt;text&lt;/Member&gt; (references "TypeFullName|key", many-to-many lists one such per line).
    /// </summary>
    public class InMemoryDataStore {
        static readonly Dictionary<string, InMemoryDataStore> stores = new Dictionary<string, InMemoryDataStore>();
        readonly Dictionary<string, Dictionary<string, StoredObject>> byType = new Dictionary<string, Dictionary<string, StoredObject>>();
        readonly Dictionary<(string, string), int> sequences = new Dictionary<(string, string), int>();
        Timer flushTimer;
        readonly Dictionary<string, long> maxKeys = new Dictionary<string, long>();
        readonly Dictionary<string, (long, Dictionary<string, List<StoredObject>>)> referrers = new Dictionary<string, (long, Dictionary<string, List<StoredObject>>)>();
        DateTime written; int checkedAt;
        long version;

        public InMemoryDataStore() { }
        public InMemoryDataStore(string fileName) {
            FileName = fileName;
            if (File.Exists(fileName)) Read();
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { if (flushTimer != null) Flush(); };
        }
        public string FileName { get; }
        /// <summary>Raised by each commit and each reading of what another process wrote.</summary>
        public long Version { get { Reload(false); return version; } }
        /// <summary>Reads the file again if another process wrote it since this one last read or wrote it (checked at most every 250 ms, and before each commit).</summary>
        void Reload(bool now) {
            if (FileName == null || !now && unchecked(Environment.TickCount - checkedAt) < 250) return;
            lock (this) {
                checkedAt = Environment.TickCount;
                if (!File.Exists(FileName) || File.GetLastWriteTimeUtc(FileName) == written) return;
                byType.Clear(); maxKeys.Clear(); referrers.Clear(); version++;
                Read();
            }
        }

        public static InMemoryDataStore Get(string connectionString) {
            var path = GetPath(connectionString);
            lock (stores) {
                var key = path ?? "memory:" + connectionString;
                if (!stores.TryGetValue(key, out var s)) stores[key] = s = path == null ? new InMemoryDataStore() : new InMemoryDataStore(path);
                return s;
            }
        }
        /// <summary>The file a connection string names ("Data Source=" value, or the whole string without '='), relative to the program's folder; null for memory.</summary>
        public static string GetPath(string connectionString) {
            var path = connectionString?.Trim();
            if (path != null && path.Contains("=")) {
                path = null;
                foreach (var part in connectionString.Split(';')) {
                    int i = part.IndexOf('=');
                    if (i > 0 && part.Substring(0, i).Replace(" ", "").Equals("datasource", StringComparison.OrdinalIgnoreCase)) path = part.Substring(i + 1).Trim().Trim('"');
                }
            }
            return string.IsNullOrEmpty(path) || path.StartsWith(":memory:") ? null : Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path));
        }

        internal StoredObject Find(string type, string key) {
            lock (this) return type != null && key != null && byType.TryGetValue(type, out var d) && d.TryGetValue(key, out var r) ? r : null;
        }
        internal List<StoredObject> RowsOf(Type type) {
            lock (this) return byType.Where(kv => IsOf(kv.Key, type)).SelectMany(kv => kv.Value.Values).ToList();
        }
        internal List<StoredObject> RowsOfKey(Type type, string key) {
            lock (this) return byType.Where(kv => kv.Value.ContainsKey(key) && IsOf(kv.Key, type)).Select(kv => kv.Value[key]).ToList();
        }
        static bool IsOf(string typeName, Type type) { var t = XPClassInfo.FindType(typeName); return t != null && type.IsAssignableFrom(t); }
        /// <summary>Rows of a type whose member holds the given reference text.</summary>
        internal List<StoredObject> Referrers(Type type, string member, string target) {
            lock (this) {
                var k = type.FullName + "." + member;
                if (!referrers.TryGetValue(k, out var e) || e.Item1 != Version) {
                    var d = new Dictionary<string, List<StoredObject>>();
                    foreach (var r in RowsOf(type))
                        if (r.Values.TryGetValue(member, out var v)) { if (!d.TryGetValue(v, out var l)) d[v] = l = new List<StoredObject>(); l.Add(r); }
                    referrers[k] = e = (Version, d);
                }
                return e.Item2.TryGetValue(target, out var list) ? list : new List<StoredObject>();
            }
        }
        internal long NextKey(string type) {
            Reload(true);
            if (!maxKeys.TryGetValue(type, out var max))
                max = byType.TryGetValue(type, out var d) ? d.Keys.Select(k => long.TryParse(k, out var n) ? n : 0).DefaultIfEmpty(0).Max() : 0;
            return maxKeys[type] = max + 1;
        }
        public int NextSequence(string type, string prefix) {
            lock (this) {
                Reload(true);
                sequences.TryGetValue((type, prefix), out var n);
                sequences[(type, prefix)] = ++n;
                // written within a moment (or by the next commit), not once per number
                if (FileName != null && flushTimer == null) flushTimer = new Timer(_ => Flush(), null, 300, Timeout.Infinite);
                return n;
            }
        }
        internal void Apply(IEnumerable<StoredObject> rows) {
            Reload(true);
            version++;
            foreach (var r in rows) {
                r.Version = version;
                if (!byType.TryGetValue(r.Type, out var d)) byType[r.Type] = d = new Dictionary<string, StoredObject>();
                d[r.Key] = r;
                if (maxKeys.TryGetValue(r.Type, out var m) && long.TryParse(r.Key, out var n) && n > m) maxKeys[r.Type] = n;
            }
            Write();
        }

        void Read() {
            var doc = new XmlDocument { PreserveWhitespace = true };
            doc.Load(FileName);
            foreach (var e in doc.DocumentElement.ChildNodes.OfType<XmlElement>()) {
                if (e.Name == "Sequence") { var k = (e.GetAttribute("Type"), e.GetAttribute("Prefix")); sequences.TryGetValue(k, out var n); sequences[k] = Math.Max(n, int.Parse(e.GetAttribute("Value"))); }
                if (e.Name != "Object") continue;
                var r = new StoredObject { Type = e.GetAttribute("Type"), Key = e.GetAttribute("Key"), Deleted = e.GetAttribute("Deleted") == "true", Version = version };
                foreach (var m in e.ChildNodes.OfType<XmlElement>()) r.Values[m.GetAttribute("Name")] = m.InnerText;
                if (!byType.TryGetValue(r.Type, out var d)) byType[r.Type] = d = new Dictionary<string, StoredObject>();
                d[r.Key] = r;
            }
            written = File.GetLastWriteTimeUtc(FileName);
        }
        void Flush() { lock (this) { Reload(true); Write(); } }
        /// <summary>Writes the whole store to a temporary file, then moves it over the store's file.</summary>
        public void Write() {
            if (FileName == null) return;
            lock (this) {
                flushTimer?.Dispose(); flushTimer = null;
                Directory.CreateDirectory(Path.GetDirectoryName(FileName));
                var tmp = FileName + ".tmp";
                using (var w = XmlWriter.Create(tmp, new XmlWriterSettings { Indent = true, NewLineHandling = NewLineHandling.Entitize })) {
                    w.WriteStartElement("XpoStore");
                    foreach (var s in sequences) {
                        w.WriteStartElement("Sequence");
                        w.WriteAttributeString("Type", s.Key.Item1); w.WriteAttributeString("Prefix", s.Key.Item2); w.WriteAttributeString("Value", s.Value.ToString());
                        w.WriteEndElement();
                    }
                    foreach (var r in byType.Values.SelectMany(d => d.Values)) {
                        w.WriteStartElement("Object");
                        w.WriteAttributeString("Type", r.Type); w.WriteAttributeString("Key", r.Key);
                        if (r.Deleted) w.WriteAttributeString("Deleted", "true");
                        foreach (var v in r.Values) { w.WriteStartElement("Member"); w.WriteAttributeString("Name", v.Key); w.WriteString(v.Value); w.WriteEndElement(); }
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                if (File.Exists(FileName)) File.Replace(tmp, FileName, null); else File.Move(tmp, FileName);
                written = File.GetLastWriteTimeUtc(FileName);
            }
        }
    }
}

namespace DevExpress.Xpo {
    public interface IDataLayer : IDisposable {
        InMemoryDataStore DataStore { get; }
        AutoCreateOption AutoCreateOption { get; }
    }
    public class SimpleDataLayer : IDataLayer {
        /// <summary>
        /// The option is only stored and nothing in these stores creates or checks a schema,
        /// whereas XPO uses it to decide whether missing tables may be created.
        /// </summary>
        public SimpleDataLayer(InMemoryDataStore store, AutoCreateOption option = AutoCreateOption.DatabaseAndSchema) { DataStore = store; AutoCreateOption = option; }
        public InMemoryDataStore DataStore { get; }
        public AutoCreateOption AutoCreateOption { get; }
        public void Dispose() { }
    }
    public static class XpoDefault {
        static IDataLayer dataLayer;
        public static string ConnectionString { get; set; }
        /// <summary>The data layer of new UnitOfWork() and new Session(); made from ConnectionString on first use.</summary>
        public static IDataLayer DataLayer {
            get => dataLayer ?? (dataLayer = GetDataLayer(ConnectionString, AutoCreateOption.DatabaseAndSchema));
            set => dataLayer = value;
        }
        /// <summary>
        /// Unlike XPO, whose GetDataLayer makes a new connection provider on each call, this stub
        /// shares one store per resolved file path (or per connection string when kept in memory)
        /// through InMemoryDataStore.Get. Two data layers made from the same string therefore see
        /// the same objects.
        /// </summary>
        public static IDataLayer GetDataLayer(string connectionString, AutoCreateOption autoCreateOption) =>
            new SimpleDataLayer(InMemoryDataStore.Get(connectionString), autoCreateOption);
    }
}
