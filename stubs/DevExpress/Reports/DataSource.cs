// Stand-in for XAF's ReportsV2 data source (CollectionDataSource) and its criteria and report-data contracts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.Xpo;

namespace DevExpress.Persistent.Base.ReportsV2 {
    public interface ISupportCriteria { CriteriaOperator Criteria { get; set; } }
    public interface IReportDataV2 { string DisplayName { get; } }

    /// <summary>
    /// The objects of ObjectTypeName (a full class name, found over the loaded assemblies) that fit CriteriaString
    /// (with ?report parameters) and Criteria, at most TopReturnedRecords of them. The objects of a type come from
    /// ObjectSource, which the application (or a test) sets: it gets the criteria with the parameter values in it.
    /// </summary>
    public class CollectionDataSource : Component, ISupportInitialize, ISupportCriteria, IListSource {
        /// <summary>The objects of a type that fit a criteria; set by the application, or by UseSession.</summary>
        public static Func<Type, CriteriaOperator, IList> ObjectSource;
        /// <summary>Loads every data source's objects from an XPO session.</summary>
        public static void UseSession(Session session) => ObjectSource = (t, c) => new XPCollection(session, t, c);

        string typeName; Type type;
        public CollectionDataSource() { }
        public CollectionDataSource(Type objectType) { ObjectType = objectType; }
        public string Name { get; set; }
        public string ObjectTypeName { get => type?.FullName ?? typeName; set { typeName = value; type = null; } }
        public Type ObjectType {
            get => type ?? (string.IsNullOrEmpty(typeName) ? null : type = FindType(typeName));
            set { type = value; typeName = value?.FullName; }
        }
        public string CriteriaString { get; set; }
        public CriteriaOperator Criteria { get; set; }
        public int TopReturnedRecords { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The objects; named ?parameters of CriteriaString are read through the resolver.</summary>
        public IList GetObjects(Func<string, object> parameters = null) {
            var t = ObjectType ?? throw new InvalidOperationException("CollectionDataSource " + Name + " has no ObjectTypeName");
            var src = ObjectSource ?? throw new InvalidOperationException("CollectionDataSource.ObjectSource is not set: the application or the test must say where objects come from");
            var crit = CriteriaParameters.Bind(CriteriaOperator.And(string.IsNullOrWhiteSpace(CriteriaString) ? null : CriteriaOperator.Parse(CriteriaString), Criteria), parameters);
            var r = src(t, crit).Cast<object>();
            return (TopReturnedRecords > 0 ? r.Take(TopReturnedRecords) : r).ToList();
        }
        bool IListSource.ContainsListCollection => false;
        IList IListSource.GetList() => GetObjects();

        static Type FindType(string name) =>
            Type.GetType(name) ?? AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(name, false)).FirstOrDefault(x => x != null)
            ?? throw new InvalidOperationException("Type " + name + " not found in the loaded assemblies");
    }
}
