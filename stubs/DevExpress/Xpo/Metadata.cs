// Stand-in for DevExpress XPO metadata: class and member infos read from the persistent classes by reflection.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using DevExpress.Xpo.Helpers;
using DevExpress.Xpo.Metadata.Helpers;

namespace DevExpress.Xpo.Metadata {
    public class XPClassInfo {
        /// <summary>
        /// One info per type is kept for the whole process, shared by every session and data layer,
        /// whereas XPO keeps class infos in a dictionary that belongs to each data layer.
        /// </summary>
        static readonly Dictionary<Type, XPClassInfo> infos = new Dictionary<Type, XPClassInfo>();
        static readonly Dictionary<string, Type> types = new Dictionary<string, Type>();
        static XPClassInfo() { AppDomain.CurrentDomain.AssemblyLoad += (s, e) => { lock (types) types.Clear(); }; }
        readonly List<XPMemberInfo> members = new List<XPMemberInfo>();
        readonly Dictionary<string, XPMemberInfo> byName = new Dictionary<string, XPMemberInfo>();

        public static XPClassInfo Get(Type type) {
            lock (infos) {
                if (infos.TryGetValue(type, out var ci)) return ci;
                ci = new XPClassInfo(type);
                infos[type] = ci;
                ci.Build();
                return ci;
            }
        }
        internal static Type FindType(string fullName) {
            lock (types) {
                if (types.TryGetValue(fullName, out var t)) return t;
                foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
                    if ((t = a.GetType(fullName, false)) != null) break;
                return types[fullName] = t;
            }
        }
        XPClassInfo(Type type) { ClassType = type; }
        void Build() {
            var t = ClassType;
            if (t.BaseType != null && t.BaseType != typeof(object)) {
                BaseClass = Get(t.BaseType);
                foreach (var m in BaseClass.members) Add(m);
                KeyProperty = BaseClass.KeyProperty;
            } else if (t == typeof(PersistentBase)) Add(new ServiceField(this, "GCRecord", typeof(int?),
                o => ((PersistentBase)o).IsDeleted ? (object)1 : null, (o, v) => ((PersistentBase)o).Session.SetDeleted((PersistentBase)o, v != null)));
            if (t.Namespace == "DevExpress.Xpo" && t.Assembly == typeof(XPClassInfo).Assembly) return;
            const BindingFlags f = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly;
            foreach (var p in t.GetProperties(f))
                if (p.GetIndexParameters().Length == 0 && p.GetGetMethod() != null && !byName.ContainsKey(p.Name)) Add(new XPMemberInfo(this, p));
            foreach (var fi in t.GetFields(f))
                if (fi.IsDefined(typeof(PersistentAttribute), true) && XpoValues.IsStorable(fi.FieldType) && !byName.ContainsKey(fi.Name)) Add(new XPMemberInfo(this, fi));
            KeyProperty = members.FirstOrDefault(m => m.IsKey) ?? KeyProperty;
        }
        void Add(XPMemberInfo m) { members.Add(m); byName[m.Name] = m; }

        public Type ClassType { get; }
        public string FullName => ClassType.FullName;
        public XPClassInfo BaseClass { get; private set; }
        public string TableName => ClassType.GetCustomAttribute<PersistentAttribute>(false)?.MapTo ?? ClassType.Name;
        public bool IsPersistent => typeof(PersistentBase).IsAssignableFrom(ClassType) && !ClassType.IsDefined(typeof(NonPersistentAttribute), false);
        public XPMemberInfo KeyProperty { get; private set; }
        public IEnumerable<XPMemberInfo> Members => members;
        public IEnumerable<XPMemberInfo> PersistentProperties => members.Where(m => m.IsPersistent);
        public IEnumerable<XPMemberInfo> ObjectProperties => members.Where(m => m.IsPersistent && m.ReferenceType != null);
        public IEnumerable<XPMemberInfo> CollectionProperties => members.Where(m => m.IsCollection);
        public XPMemberInfo FindMember(string name) => name != null && byName.TryGetValue(name, out var m) ? m : null;
        /// <summary>
        /// A missing member throws ArgumentException here, whereas XPO's GetMember throws its own
        /// PropertyMissingException.
        /// </summary>
        public XPMemberInfo GetMember(string name) => FindMember(name) ?? throw new ArgumentException($"Member '{name}' not found in {FullName}.");
        public bool IsAssignableTo(XPClassInfo other) => other.ClassType.IsAssignableFrom(ClassType);
        public object CreateNewObject(Session session) => Activator.CreateInstance(ClassType, session);
        public override string ToString() => FullName;
    }

    public class XPMemberInfo {
        readonly PropertyInfo prop;
        readonly FieldInfo field;
        readonly Type refType, elementType;
        XPMemberInfo associated;
        bool associatedFound;

        protected XPMemberInfo(XPClassInfo owner, string name, Type type) { Owner = owner; Name = name; MemberType = type; }
        internal XPMemberInfo(XPClassInfo owner, MemberInfo mi) : this(owner, mi.Name, (mi as PropertyInfo)?.PropertyType ?? ((FieldInfo)mi).FieldType) {
            prop = mi as PropertyInfo; field = mi as FieldInfo;
            var key = mi.GetCustomAttribute<KeyAttribute>(true);
            var assoc = mi.GetCustomAttribute<AssociationAttribute>(true);
            IsKey = key != null; IsAutoGenerate = key?.AutoGenerate == true;
            AssociationName = assoc?.Name;
            IsAggregated = mi.IsDefined(typeof(AggregatedAttribute), true);
            IsAliased = mi.IsDefined(typeof(PersistentAliasAttribute), true);
            MappingField = mi.GetCustomAttribute<PersistentAttribute>(true)?.MapTo ?? Name;
            IsReadOnly = prop != null && prop.GetSetMethod() == null;
            IsCollection = typeof(XPBaseCollection).IsAssignableFrom(MemberType);
            if (IsCollection) elementType = assoc?.ElementType ?? (MemberType.IsGenericType ? MemberType.GetGenericArguments()[0] : typeof(object));
            else if (typeof(PersistentBase).IsAssignableFrom(MemberType)) refType = MemberType;
            IsPersistent = field != null || !IsCollection && !IsAliased && !mi.IsDefined(typeof(NonPersistentAttribute), true)
                && XpoValues.IsStorable(MemberType) && (!IsReadOnly || IsKey && prop.GetSetMethod(true) != null);
        }

        public XPClassInfo Owner { get; }
        public string Name { get; }
        public Type MemberType { get; }
        public string MappingField { get; protected set; }
        public bool IsKey { get; }
        public bool IsAutoGenerate { get; }
        public bool IsPersistent { get; protected set; }
        public bool IsReadOnly { get; }
        public bool IsAliased { get; }
        public bool IsCollection { get; }
        public bool IsAggregated { get; }
        public string AssociationName { get; }
        public bool IsAssociation => AssociationName != null;
        public bool IsAssociationList => IsCollection && IsAssociation;
        public bool IsManyToMany => IsCollection && GetAssociatedMember()?.IsCollection == true;
        public XPClassInfo ReferenceType => refType == null ? null : XPClassInfo.Get(refType);
        public XPClassInfo CollectionElementType => elementType == null ? null : XPClassInfo.Get(elementType);

        public XPMemberInfo GetAssociatedMember() {
            if (!associatedFound && IsAssociation) {
                var other = IsCollection ? CollectionElementType : ReferenceType;
                associated = other?.Members.FirstOrDefault(m => m != this && m.AssociationName == AssociationName);
                associatedFound = true;
            }
            return associated;
        }
        public Attribute FindAttributeInfo(Type attributeType) => ((MemberInfo)prop ?? field)?.GetCustomAttribute(attributeType, true);
        public bool HasAttribute(Type attributeType) => FindAttributeInfo(attributeType) != null;

        public virtual object GetValue(object obj) => prop != null ? prop.GetValue(obj) : field.GetValue(obj);
        public virtual void SetValue(object obj, object value) {
            if (IsCollection) throw new InvalidOperationException($"{Name} is a collection.");
            value = XpoValues.Coerce(value, MemberType);
            if (prop != null) prop.GetSetMethod(true).Invoke(obj, new[] { value });
            else field.SetValue(obj, value);
            if (obj is PersistentBase p) {
                if (IsAssociation) p.Session.Relink(p, this, value as PersistentBase);
                if (field != null && !p.IsLoading) p.Session.MarkChanged(p);
            }
        }
        public override string ToString() => Name;
    }
}

namespace DevExpress.Xpo.Metadata.Helpers {
    /// <summary>A member the framework keeps for itself (GCRecord: the deferred-deletion mark).</summary>
    public class ServiceField : XPMemberInfo {
        readonly Func<object, object> get;
        readonly Action<object, object> set;
        public ServiceField(XPClassInfo owner, string name, Type type, Func<object, object> get, Action<object, object> set) : base(owner, name, type) {
            this.get = get; this.set = set; IsPersistent = true; MappingField = name;
        }
        public override object GetValue(object obj) => get(obj);
        public override void SetValue(object obj, object value) => set(obj, value);
    }
}

namespace DevExpress.Xpo.Helpers {
    /// <summary>Converts member values to and from the store's text form.</summary>
    public static class XpoValues {
        static readonly CultureInfo inv = CultureInfo.InvariantCulture;
        public static bool IsStorable(Type t) {
            t = Nullable.GetUnderlyingType(t) ?? t;
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime) || t == typeof(Guid)
                || t == typeof(TimeSpan) || t == typeof(byte[]) || typeof(PersistentBase).IsAssignableFrom(t);
        }
        public static object Coerce(object v, Type t) {
            if (v == null || v is DBNull) return t.IsValueType && Nullable.GetUnderlyingType(t) == null ? Activator.CreateInstance(t) : null;
            if (t.IsInstanceOfType(v)) return v;
            var u = Nullable.GetUnderlyingType(t) ?? t;
            if (v is string s) return Parse(s, u);
            if (u.IsEnum) return Enum.ToObject(u, v);
            return Convert.ChangeType(v, u, inv);
        }
        public static object Parse(string s, Type t) {
            var u = Nullable.GetUnderlyingType(t) ?? t;
            if (s == null) return Coerce(null, t);
            if (u == typeof(string) || u == typeof(object)) return s;
            if (u == typeof(byte[])) return Convert.FromBase64String(s);
            if (u == typeof(DateTime)) return DateTime.Parse(s, inv, DateTimeStyles.RoundtripKind);
            if (u == typeof(Guid)) return Guid.Parse(s);
            if (u == typeof(TimeSpan)) return TimeSpan.Parse(s, inv);
            if (u.IsEnum) return Enum.Parse(u, s);
            if (u == typeof(char)) return s.Length > 0 ? s[0] : '\0';
            return Convert.ChangeType(s, u, inv);
        }
        /// <summary>Text form of a value; a persistent object gives "TypeFullName|key".</summary>
        public static string Format(object v) {
            switch (v) {
                case null: return null;
                case string s: return s;
                case byte[] b: return Convert.ToBase64String(b);
                case DateTime d: return d.ToString("o", inv);
                case double d: return d.ToString("R", inv);
                case float f: return f.ToString("R", inv);
                case Enum e: return e.ToString();
                case PersistentBase p: return p.ClassInfo.FullName + "|" + Format(p.ClassInfo.KeyProperty?.GetValue(p));
                case IFormattable f: return f.ToString(null, inv);
                default: return v.ToString();
            }
        }
    }
}
