// Stand-in for System.Management (WMI): Win32_Processor, Win32_BIOS, Win32_BaseBoard and
// Win32_NetworkAdapterConfiguration, answered from /proc and /sys.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management {
    public class PropertyData { internal PropertyData(string name, object value) { Name = name; Value = value; } public string Name { get; } public object Value { get; } }
    public class PropertyDataCollection : IEnumerable {
        readonly Dictionary<string, PropertyData> items = new Dictionary<string, PropertyData>(StringComparer.OrdinalIgnoreCase);
        internal void Add(string name, object value) => items[name] = new PropertyData(name, value);
        public PropertyData this[string propertyName] => items.TryGetValue(propertyName, out var p) ? p : throw new ManagementException("Not found");
        public IEnumerator GetEnumerator() => items.Values.GetEnumerator();
    }
    public class ManagementException : SystemException { public ManagementException(string message) : base(message) { } }
    public class ManagementObject {
        public PropertyDataCollection Properties { get; } = new PropertyDataCollection();
        public object this[string propertyName] => Properties[propertyName].Value;
    }
    public class ManagementObjectCollection : IEnumerable {
        readonly List<ManagementObject> items;
        internal ManagementObjectCollection(IEnumerable<ManagementObject> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }
    public class ManagementObjectSearcher {
        readonly string className;
        /// <summary>
        /// Only the class name after FROM is kept, and any select list or WHERE clause is ignored,
        /// so every instance comes back with every property this stub gives it, where WMI filters
        /// and projects by the query.
        /// </summary>
        public ManagementObjectSearcher(string queryString) { className = Regex.Match(queryString, @"from\s*(\w+)", RegexOptions.IgnoreCase).Groups[1].Value; }
        public ManagementObjectCollection Get() => new ManagementObjectCollection(Wmi.Instances(className));
    }
    public class ManagementClass : ManagementObject {
        readonly string className;
        /// <summary>
        /// The path is taken whole as the class name, so a namespace-qualified path such as
        /// root\cimv2:Win32_BIOS ends in the invalid-class error, where WMI resolves it.
        /// </summary>
        public ManagementClass(string path) { className = path; }
        public ManagementObjectCollection GetInstances() => new ManagementObjectCollection(Wmi.Instances(className));
    }
    static class Wmi {
        static string Read(string path) { try { return File.ReadAllText(path).Trim(); } catch (Exception) { return null; } }
        static ManagementObject Make(params (string, object)[] properties) {
            var o = new ManagementObject();
            foreach (var (n, v) in properties) o.Properties.Add(n, v);
            return o;
        }
        // CPUID leaf 1: EDX feature bits from the flags /proc/cpuinfo lists, then EAX from family, model and stepping.
        static readonly string[] EdxFlags = { "fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov",
            "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe" };
        static string ProcessorId() {
            var info = (Read("/proc/cpuinfo") ?? "").Split('\n').TakeWhile(l => l.Trim() != "")
                .Select(l => l.Split(new[] { ':' }, 2)).Where(p => p.Length == 2).GroupBy(p => p[0].Trim()).ToDictionary(g => g.Key, g => g.First()[1].Trim());
            int Num(string key) => info.TryGetValue(key, out var v) && int.TryParse(v, out var n) ? n : 0;
            var flags = new HashSet<string>((info.TryGetValue("flags", out var f) ? f : "").Split(' '));
            uint edx = 0;
            // The bits come from the flags the kernel lists for the first processor rather than
            // from the CPUID instruction, so bits 10 and 20 stay clear, as does any feature the
            // kernel does not list under its name here.
            for (int i = 0; i < 32; i++) if (EdxFlags[i] != "" && flags.Contains(EdxFlags[i])) edx |= 1u << i;
            int family = Num("cpu family"), model = Num("model");
            uint eax = (uint)(Num("stepping") | (model & 0xF) << 4 | Math.Min(family, 0xF) << 8 | (model >> 4) << 16 | Math.Max(family - 0xF, 0) << 20);
            return edx.ToString("X8") + eax.ToString("X8");
        }
        internal static IEnumerable<ManagementObject> Instances(string className) {
            switch (className.ToLowerInvariant()) {
                case "win32_processor": return new[] { Make(("ProcessorId", ProcessorId())) };
                case "win32_bios": return new[] { Make(("Manufacturer", Read("/sys/class/dmi/id/bios_vendor") ?? ""), ("SMBIOSBIOSVersion", Read("/sys/class/dmi/id/bios_version") ?? "")) };
                case "win32_baseboard": return new[] { Make(("Product", Read("/sys/class/dmi/id/board_name") ?? Read("/sys/class/dmi/id/product_name") ?? ""), ("Manufacturer", Read("/sys/class/dmi/id/board_vendor") ?? "")) };
                case "win32_networkadapterconfiguration":
                    return (Directory.Exists("/sys/class/net") ? Directory.GetDirectories("/sys/class/net") : new string[0]).OrderBy(d => d)
                        .Where(d => Path.GetFileName(d) != "lo")
                        .Select(d => Make(("Description", Path.GetFileName(d)), ("MacAddress", (Read(Path.Combine(d, "address")) ?? "").ToUpperInvariant()),
                            ("IPEnabled", Read(Path.Combine(d, "operstate")) == "up"))).ToList();
                default: throw new ManagementException("Invalid class " + className);
            }
        }
    }
}
