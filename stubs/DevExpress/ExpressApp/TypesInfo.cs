// Stand-in for XAF's types info (DevExpress.ExpressApp.DC): type and member metadata read by reflection.
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.Xpo;
using DevExpress.Xpo.Metadata;

namespace DevExpress.ExpressApp.DC {
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class DomainLogicAttribute : Attribute { public DomainLogicAttribute(Type interfaceType) { InterfaceType = interfaceType; } public Type InterfaceType { get; } }
    public interface ITypesInfo {
        ITypeInfo FindTypeInfo(Type type);
        ITypeInfo FindTypeInfo(string typeName);
        ITypeInfo RegisterEntity(Type type);
        IEnumerable<ITypeInfo> PersistentTypes { get; }
    }
    public interface ITypeInfo {
        Type Type { get; } string Name { get; } string FullName { get; } ITypeInfo Base { get; }
        bool IsPersistent { get; } bool IsDomainComponent { get; } bool IsAbstract { get; } bool IsInterface { get; } bool IsVisible { get; }
        IEnumerable<IMemberInfo> Members { get; } IEnumerable<IMemberInfo> OwnMembers { get; } IMemberInfo KeyMember { get; } IMemberInfo DefaultMember { get; }
        IMemberInfo FindMember(string name);
        T FindAttribute<T>() where T : Attribute; T FindAttribute<T>(bool recursive) where T : Attribute; IEnumerable<T> FindAttributes<T>() where T : Attribute;
        bool IsAttributeDefined<T>(bool recursive) where T : Attribute;
        void AddAttribute(Attribute attribute);
        bool IsAssignableFrom(ITypeInfo other);
    }
    public interface IMemberInfo {
        string Name { get; } string BindingName { get; } string DisplayName { get; } Type MemberType { get; } ITypeInfo Owner { get; } ITypeInfo MemberTypeInfo { get; }
        bool IsPersistent { get; } bool IsAliased { get; } bool IsVisible { get; } bool IsReadOnly { get; } bool IsPublic { get; } bool IsKey { get; }
        bool IsList { get; } Type ListElementType { get; } ITypeInfo ListElementTypeInfo { get; } bool IsAssociation { get; } bool IsAggregated { get; }
        object GetValue(object obj); void SetValue(object obj, object value);
        T FindAttribute<T>() where T : Attribute; IEnumerable<T> FindAttributes<T>() where T : Attribute; void AddAttribute(Attribute attribute);
    }
    /// <summary>Type metadata from reflection, with attributes that CustomizeTypesInfo adds.</summary>
    public class XafTypeInfo : ITypeInfo {
        readonly TypesInfo owner; readonly List<Attribute> added = new List<Attribute>(); List<XafMemberInfo> members;
        internal XafTypeInfo(TypesInfo owner, Type type) { this.owner = owner; Type = type; }
        public Type Type { get; }
        public string Name => Type.Name; public string FullName => Type.FullName;
        public ITypeInfo Base => Type.BaseType == null ? null : owner.FindTypeInfo(Type.BaseType);
        public bool IsPersistent => typeof(PersistentBase).IsAssignableFrom(Type) && XPClassInfo.Get(Type).IsPersistent;
        public bool IsDomainComponent => IsPersistent || IsAttributeDefined<DomainComponentAttribute>(true);
        public bool IsAbstract => Type.IsAbstract; public bool IsInterface => Type.IsInterface;
        public bool IsVisible => FindAttribute<BrowsableAttribute>()?.Browsable != false;
        public IEnumerable<IMemberInfo> Members => members ?? (members = Load());
        public IEnumerable<IMemberInfo> OwnMembers => Members.Where(m => ((XafMemberInfo)m).Declared == Type);
        public IMemberInfo KeyMember => Members.FirstOrDefault(m => m.IsKey);
        public IMemberInfo DefaultMember {
            get { var n = FindAttribute<XafDefaultPropertyAttribute>()?.Name ?? FindAttribute<DefaultPropertyAttribute>()?.Name; return n == null ? Members.FirstOrDefault(m => m.Name == "Name" || m.Name.EndsWith("Name")) : FindMember(n); }
        }
        List<XafMemberInfo> Load() {
            var ci = typeof(PersistentBase).IsAssignableFrom(Type) ? XPClassInfo.Get(Type) : null;
            return Type.GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.GetIndexParameters().Length == 0)
                .GroupBy(p => p.Name).Select(g => new XafMemberInfo(this, g.OrderBy(p => Depth(p.DeclaringType)).Last(), ci?.FindMember(g.Key))).ToList();
        }
        static int Depth(Type t) { int d = 0; for (; t != null; t = t.BaseType) d++; return d; }
        /// <summary>A member by name or by a dotted path ("Customer.BuyerName").</summary>
        public IMemberInfo FindMember(string name) {
            if (string.IsNullOrEmpty(name)) return null;
            var i = name.IndexOf('.');
            if (i < 0) return Members.FirstOrDefault(m => m.Name == name);
            var first = FindMember(name.Substring(0, i));
            var rest = first?.MemberTypeInfo.FindMember(name.Substring(i + 1));
            return rest == null ? null : new MemberPath(this, name, first, rest);
        }
        public T FindAttribute<T>() where T : Attribute => FindAttribute<T>(true);
        public T FindAttribute<T>(bool recursive) where T : Attribute => FindAttributes<T>(recursive).FirstOrDefault();
        public IEnumerable<T> FindAttributes<T>() where T : Attribute => FindAttributes<T>(true);
        /// <summary>
        /// Attributes added through AddAttribute are collected from this type and from its direct
        /// base type only, so an attribute added to a grandparent's type info is not found here,
        /// while XAF's recursive search walks the whole base chain.
        /// </summary>
        IEnumerable<T> FindAttributes<T>(bool recursive) => added.OfType<T>().Concat(Type.GetCustomAttributes(typeof(T), recursive).Cast<T>())
            .Concat(recursive && Type.BaseType != null ? ((XafTypeInfo)owner.FindTypeInfo(Type.BaseType)).added.OfType<T>() : Enumerable.Empty<T>());
        public bool IsAttributeDefined<T>(bool recursive) where T : Attribute => FindAttributes<T>(recursive).Any();
        public void AddAttribute(Attribute attribute) => added.Add(attribute);
        public bool IsAssignableFrom(ITypeInfo other) => other != null && Type.IsAssignableFrom(other.Type);
        public override string ToString() => FullName;
    }
    public class XafMemberInfo : IMemberInfo {
        readonly PropertyInfo prop; readonly XPMemberInfo xp; readonly List<Attribute> added = new List<Attribute>();
        internal XafMemberInfo(XafTypeInfo owner, PropertyInfo prop, XPMemberInfo xp) { Owner = owner; this.prop = prop; this.xp = xp; }
        internal Type Declared => prop.DeclaringType;
        public virtual string Name => prop.Name; public virtual string BindingName => Name;
        public string DisplayName => FindAttribute<System.ComponentModel.DisplayNameAttribute>()?.DisplayName ?? FindAttribute<XafDisplayNameAttribute>()?.DisplayName ?? DevExpress.ExpressApp.Utils.CaptionHelper.ConvertCompoundName(Name);
        public virtual Type MemberType => prop.PropertyType;
        public ITypeInfo Owner { get; }
        public ITypeInfo MemberTypeInfo => XafTypesInfo.Instance.FindTypeInfo(MemberType);
        public bool IsPersistent => xp?.IsPersistent == true;
        public bool IsAliased => prop.IsDefined(typeof(PersistentAliasAttribute), true);
        public bool IsVisible => FindAttribute<BrowsableAttribute>()?.Browsable != false;
        public bool IsReadOnly => prop.GetSetMethod() == null && !IsList;
        public bool IsPublic => true;
        public bool IsKey => xp?.IsKey == true || prop.IsDefined(typeof(Data.KeyAttribute), true);
        public bool IsList => MemberType != typeof(string) && typeof(IEnumerable).IsAssignableFrom(MemberType) && ListElementType != null;
        public Type ListElementType => xp?.CollectionElementType?.ClassType
            ?? MemberType.GetInterfaces().Concat(new[] { MemberType }).FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>))?.GetGenericArguments()[0];
        public ITypeInfo ListElementTypeInfo => ListElementType == null ? null : XafTypesInfo.Instance.FindTypeInfo(ListElementType);
        public bool IsAssociation => xp?.IsAssociation == true; public bool IsAggregated => xp?.IsAggregated == true;
        public virtual object GetValue(object obj) => obj == null ? null : prop.GetValue(obj);
        public virtual void SetValue(object obj, object value) { if (obj != null) prop.SetValue(obj, DevExpress.Xpo.Helpers.XpoValues.Coerce(value, MemberType)); }
        public T FindAttribute<T>() where T : Attribute => FindAttributes<T>().FirstOrDefault();
        public IEnumerable<T> FindAttributes<T>() where T : Attribute => added.OfType<T>().Concat(prop.GetCustomAttributes(typeof(T), true).Cast<T>());
        public void AddAttribute(Attribute attribute) => added.Add(attribute);
        public override string ToString() => Name;
    }
    sealed class MemberPath : XafMemberInfo {
        readonly string path; readonly IMemberInfo first, last;
        internal MemberPath(XafTypeInfo owner, string path, IMemberInfo first, IMemberInfo rest) : base(owner, typeof(MemberPath).GetProperty(nameof(Path)), null) { this.path = path; this.first = first; last = rest; }
        public string Path => path;
        public override string Name => path;
        public override string BindingName => path;
        public override Type MemberType => last.MemberType;
        public override object GetValue(object obj) => last.GetValue(first.GetValue(obj));
        public override void SetValue(object obj, object value) => last.SetValue(first.GetValue(obj), value);
    }
    public class TypesInfo : ITypesInfo {
        readonly ConcurrentDictionary<Type, XafTypeInfo> infos = new ConcurrentDictionary<Type, XafTypeInfo>();
        readonly HashSet<Type> registered = new HashSet<Type>();
        public ITypeInfo FindTypeInfo(Type type) => type == null ? null : infos.GetOrAdd(type, t => new XafTypeInfo(this, t));
        public ITypeInfo FindTypeInfo(string typeName) => FindTypeInfo(registered.FirstOrDefault(t => t.FullName == typeName || t.Name == typeName)
            ?? AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(typeName, false)).FirstOrDefault(t => t != null));
        public ITypeInfo RegisterEntity(Type type) { lock (registered) registered.Add(type); return FindTypeInfo(type); }
        public IEnumerable<ITypeInfo> RegisteredTypes { get { lock (registered) return registered.Select(FindTypeInfo).ToList(); } }
        public IEnumerable<ITypeInfo> PersistentTypes => RegisteredTypes.Where(t => t.IsPersistent);
    }
}
namespace DevExpress.ExpressApp {
    public static class XafTypesInfo {
        public static DC.ITypesInfo Instance { get; } = new DC.TypesInfo();
    }
}
namespace DevExpress.ExpressApp.Utils {
    public static class CaptionHelper {
        /// <summary>"MobileNumber" gives "Mobile Number".</summary>
        public static string ConvertCompoundName(string name) =>
            string.IsNullOrEmpty(name) ? name : System.Text.RegularExpressions.Regex.Replace(name.Replace('_', ' '), "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ").Trim();
        /// <summary>The class's display name attribute (declared or added to its type info), else its name in words.</summary>
        public static string GetClassCaption(Type type) {
            // Here the caption comes only from attributes and the type name, whereas XAF's
            // CaptionHelper takes class captions from the loaded Application Model.
            var t = type == null ? null : XafTypesInfo.Instance.FindTypeInfo(type);
            return t == null ? null : t.FindAttribute<DevExpress.ExpressApp.DC.XafDisplayNameAttribute>()?.DisplayName
                ?? t.FindAttribute<System.ComponentModel.DisplayNameAttribute>()?.DisplayName ?? t.FindAttribute<DevExpress.Xpo.DisplayNameAttribute>()?.DisplayName ?? ConvertCompoundName(type.Name);
        }
        public static string GetMemberCaption(Type type, string member) => XafTypesInfo.Instance.FindTypeInfo(type)?.FindMember(member)?.DisplayName ?? ConvertCompoundName(member);
    }
}
