// Stand-in for XAF's object spaces: XPO-backed, non-persistent and composite, and their providers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Xpo;
using DevExpress.Xpo;
using DevExpress.Xpo.DB;

namespace DevExpress.ExpressApp {
    public interface IObjectSpaceProvider { IObjectSpace CreateObjectSpace(); IObjectSpace CreateUpdatingObjectSpace(bool allowUpdateSchema); string ConnectionString { get; } }
    public abstract class BaseObjectSpace : IObjectSpace {
        /// <summary>
        /// Nothing in this stub reads this flag, so an unregistered entity type never causes an
        /// exception; in XAF, setting it makes object spaces throw for entity types that are not
        /// registered.
        /// </summary>
        public static bool ThrowExceptionForNotRegisteredEntityType { get; set; }
        public object Owner { get; set; }
        public event EventHandler<System.ComponentModel.CancelEventArgs> Committing;
        public event EventHandler Committed;
        /// <summary>Raised after Refresh has re-read the objects (views then take their objects from the object space again).</summary>
        public event EventHandler Reloaded;
        protected void OnReloaded() => Reloaded?.Invoke(this, EventArgs.Empty);
        public DevExpress.ExpressApp.DC.ITypesInfo TypesInfo => XafTypesInfo.Instance;
        public virtual IList ModifiedObjects => new object[0];
        public virtual bool IsNewObject(object obj) => false;
        public virtual bool IsDeletedObject(object obj) => obj is PersistentBase p && p.IsDeleted;
        public object CreateCollection(Type objectType, CriteriaOperator criteria) => new ArrayList(GetObjects(objectType, criteria));
        public void SetTopReturnedObjectsCount(object collection, int topReturnedObjects) { if (collection is ArrayList l && topReturnedObjects > 0 && l.Count > topReturnedObjects) l.RemoveRange(topReturnedObjects, l.Count - topReturnedObjects); }
        /// <summary>A DataView with a column per expression (named by it) and a row per object that fits the criteria.</summary>
        public object CreateDataView(Type objectType, IList<DataViewExpression> expressions, CriteriaOperator criteria, IList<SortProperty> sorting) {
            var table = new DataTable(objectType.Name);
            foreach (var x in expressions) table.Columns.Add(x.Name, typeof(object));
            var parsed = expressions.Select(x => CriteriaOperator.Parse(x.Expression)).ToList();
            foreach (var o in GetObjects(objectType, criteria)) table.Rows.Add(parsed.Select(e => CriteriaEvaluator.Evaluate(e, o) ?? DBNull.Value).ToArray());
            if (sorting?.Count > 0) table.DefaultView.Sort = string.Join(",", sorting.Select(x => "[" + x.PropertyName + "]" + (x.Direction == SortingDirection.Descending ? " DESC" : "")));
            return table.DefaultView;
        }
        public event EventHandler Disposed;
        public abstract IList GetObjects(Type objectType, CriteriaOperator criteria);
        public IList<T> GetObjects<T>() => GetObjects<T>(null);
        public IList<T> GetObjects<T>(CriteriaOperator criteria) => GetObjects(typeof(T), criteria).Cast<T>().ToList();
        public virtual IQueryable<T> GetObjectsQuery<T>(bool inTransaction = false) => GetObjects<T>().AsQueryable();
        public int GetObjectsCount(Type objectType, CriteriaOperator criteria) => GetObjects(objectType, criteria).Count;
        public T FindObject<T>(CriteriaOperator criteria) => (T)FindObject(typeof(T), criteria);
        public virtual object FindObject(Type objectType, CriteriaOperator criteria) => GetObjects(objectType, criteria).Cast<object>().FirstOrDefault();
        public T FindObject<T>(CriteriaOperator criteria, bool inTransaction) => (T)FindObject(typeof(T), criteria, inTransaction);
        public virtual object FindObject(Type objectType, CriteriaOperator criteria, bool inTransaction) => FindObject(objectType, criteria);
        public T CreateObject<T>() => (T)CreateObject(typeof(T));
        public abstract object CreateObject(Type type);
        public T GetObject<T>(T obj) => (T)GetObject((object)obj);
        public abstract object GetObject(object obj);
        public T GetObjectByKey<T>(object key) => (T)GetObjectByKey(typeof(T), key);
        public abstract object GetObjectByKey(Type objectType, object key);
        public abstract object GetKeyValue(object obj);
        public string GetKeyValueAsString(object obj) => Convert.ToString(GetKeyValue(obj));
        public virtual object Evaluate(Type objectType, CriteriaOperator expression, CriteriaOperator criteria) => CriteriaEvaluator.EvaluateOver(expression, GetObjects(objectType, criteria));
        public virtual bool IsKnownType(Type type) => true;
        public void CommitChanges() {
            var e = new System.ComponentModel.CancelEventArgs(); Committing?.Invoke(this, e);
            if (e.Cancel) return;
            DoCommit(); Committed?.Invoke(this, EventArgs.Empty);
        }
        protected abstract void DoCommit();
        public abstract void Rollback();
        public abstract void Delete(object obj);
        public virtual void Refresh() { }
        public abstract bool IsModified { get; }
        public virtual void Dispose() => Disposed?.Invoke(this, EventArgs.Empty);
    }
    /// <summary>An object space over one XPO unit of work.</summary>
    public class XPObjectSpace : BaseObjectSpace {
        public XPObjectSpace(UnitOfWork session) { Session = session; }
        public UnitOfWork Session { get; private set; }
        public override IList GetObjects(Type objectType, CriteriaOperator criteria) =>
            (IList)Session.GetObjectsInTransaction(Session.GetClassInfo(objectType), criteria, null);
        public override IQueryable<T> GetObjectsQuery<T>(bool inTransaction = false) => new XPQuery<T>(Session, inTransaction);
        /// <summary>As in XAF, only stored objects unless inTransaction, which also sees the new ones not yet committed.</summary>
        public override object FindObject(Type objectType, CriteriaOperator criteria) => FindObject(objectType, criteria, false);
        public override object FindObject(Type objectType, CriteriaOperator criteria, bool inTransaction) =>
            Session.FindObject(inTransaction ? PersistentCriteriaEvaluationBehavior.InTransaction : PersistentCriteriaEvaluationBehavior.BeforeTransaction, objectType, criteria);
        public override object CreateObject(Type type) => Session.GetClassInfo(type).CreateNewObject(Session);
        public override object GetObject(object obj) => obj == null || obj is PersistentBase p && p.Session == Session ? obj : Session.GetObjectByKey(obj.GetType(), Session.GetKeyValue(obj));
        public override object GetObjectByKey(Type objectType, object key) => Session.GetObjectByKey(objectType, key);
        public override object GetKeyValue(object obj) => Session.GetKeyValue(obj);
        public override object Evaluate(Type objectType, CriteriaOperator expression, CriteriaOperator criteria) => Session.Evaluate(objectType, expression, criteria);
        public override bool IsKnownType(Type type) => typeof(PersistentBase).IsAssignableFrom(type);
        protected override void DoCommit() => Session.CommitChanges();
        public override void Rollback() => Session.RollbackTransaction();
        /// <summary>Deletes an object, or each object of a list.</summary>
        public override void Delete(object obj) { if (obj is ICollection list) Session.Delete(list); else Session.Delete(obj); }
        public override void Refresh() { var layer = Session.DataLayer; Session.Dispose(); Session = new UnitOfWork(layer); OnReloaded(); }
        public override bool IsModified => Session.GetObjectsToSave().Count > 0;
        public override IList ModifiedObjects => Session.GetObjectsToSave().Cast<object>().ToList();
        public override bool IsNewObject(object obj) => Session.IsNewObject(obj);
    }
    /// <summary>Objects of non-persistent types, supplied by ObjectsGetting handlers; persistent types go to the additional object spaces.</summary>
    public class CompositeObjectSpace : BaseObjectSpace {
        readonly List<object> created = new List<object>();
        public List<IObjectSpace> AdditionalObjectSpaces { get; } = new List<IObjectSpace>();
        public void PopulateAdditionalObjectSpaces(XafApplication application) {
            if (!AdditionalObjectSpaces.Any()) { var os = application.CreateObjectSpace(typeof(PersistentBase)); if (os is BaseObjectSpace b) b.Owner = this; AdditionalObjectSpaces.Add(os); }
        }
        /// <summary>
        /// Only XPObjectSpace entries are consulted, so any other kind of additional object space
        /// never gets a type; XAF's composite object space routes a type to whichever additional
        /// object space reports it as known.
        /// </summary>
        IObjectSpace For(Type type) => AdditionalObjectSpaces.FirstOrDefault(os => os is XPObjectSpace x && x.IsKnownType(type));
        public override IList GetObjects(Type objectType, CriteriaOperator criteria) {
            var other = For(objectType); if (other != null) return other.GetObjects(objectType, criteria);
            var e = new ObjectsGettingEventArgs(objectType, criteria);
            ObjectsGetting?.Invoke(this, e);
            return (e.Objects ?? created.Where(objectType.IsInstanceOfType).ToList()).Cast<object>().Where(o => CriteriaEvaluator.Fit(e.Objects == null ? criteria : null, o)).ToList();
        }
        public event EventHandler<ObjectsGettingEventArgs> ObjectsGetting;
        public override object CreateObject(Type type) {
            var other = For(type); if (other != null) return other.CreateObject(type);
            var o = Activator.CreateInstance(type);
            if (o is IObjectSpaceLink link) link.ObjectSpace = this;
            (o as IXafEntityObject)?.OnCreated();
            created.Add(o);
            return o;
        }
        public override object GetObject(object obj) => obj == null ? null : For(obj.GetType())?.GetObject(obj) ?? obj;
        public override object GetObjectByKey(Type objectType, object key) => For(objectType)?.GetObjectByKey(objectType, key);
        public override object GetKeyValue(object obj) => For(obj.GetType())?.GetKeyValue(obj) ?? obj;
        protected override void DoCommit() { foreach (var os in AdditionalObjectSpaces) os.CommitChanges(); }
        public override void Rollback() { foreach (var os in AdditionalObjectSpaces) os.Rollback(); }
        public override void Delete(object obj) { var other = obj == null ? null : For(obj.GetType()); if (other != null) other.Delete(obj); else created.Remove(obj); }
        public override bool IsModified => AdditionalObjectSpaces.Any(os => os.IsModified);
        public override IList ModifiedObjects => AdditionalObjectSpaces.SelectMany(os => os.ModifiedObjects.Cast<object>()).ToList();
        public override bool IsNewObject(object obj) => obj != null && (created.Contains(obj) || For(obj.GetType())?.IsNewObject(obj) == true);
    }
    public class NonPersistentObjectSpace : CompositeObjectSpace { }
    public class ObjectsGettingEventArgs : EventArgs {
        public ObjectsGettingEventArgs(Type objectType, CriteriaOperator criteria) { ObjectType = objectType; Criteria = criteria; }
        public Type ObjectType { get; }
        public CriteriaOperator Criteria { get; }
        public IList Objects { get; set; }
    }
    public class NonPersistentObjectSpaceProvider : IObjectSpaceProvider {
        /// <summary>
        /// Both arguments are ignored and each object space takes XafTypesInfo.Instance through
        /// BaseObjectSpace, unlike XAF, where the provider passes the given types info on to the
        /// object spaces it creates.
        /// </summary>
        public NonPersistentObjectSpaceProvider(object typesInfo, object typeInfoSource) { }
        public IObjectSpace CreateObjectSpace() => new NonPersistentObjectSpace();
        public IObjectSpace CreateUpdatingObjectSpace(bool allowUpdateSchema) => CreateObjectSpace();
        public string ConnectionString => null;
    }
}
namespace DevExpress.ExpressApp.Xpo {
    /// <summary>Object spaces over the data store that a connection string names.</summary>
    public class XPObjectSpaceProvider : IObjectSpaceProvider {
        /// <summary>
        /// The connection argument is dropped and only the connection string is used, unlike XAF,
        /// where a given connection is used for the data layer.
        /// </summary>
        public XPObjectSpaceProvider(string connectionString, IDbConnection connection) { ConnectionString = connectionString; }
        /// <summary>
        /// threadSafe and useSeparateDataLayers are ignored here, while XAF uses them to set up its
        /// data layer.
        /// </summary>
        public XPObjectSpaceProvider(string connectionString, IDbConnection connection, bool threadSafe, bool useSeparateDataLayers) : this(connectionString, connection) { }
        public string ConnectionString { get; }
        public IDataLayer DataLayer => XpoDefault.GetDataLayer(ConnectionString ?? "", AutoCreateOption.DatabaseAndSchema);
        public IObjectSpace CreateObjectSpace() => new XPObjectSpace(new UnitOfWork(DataLayer));
        /// <summary>
        /// allowUpdateSchema is ignored and every object space's data layer is opened with
        /// AutoCreateOption.DatabaseAndSchema, whereas in XAF this flag decides whether the
        /// updating object space may change the schema.
        /// </summary>
        public IObjectSpace CreateUpdatingObjectSpace(bool allowUpdateSchema) => CreateObjectSpace();
    }
    /// <summary>
    /// Returns null here; XAF returns the XPO type info source that registers persistent classes
    /// with the types info.
    /// </summary>
    public static class XpoTypesInfoHelper { public static object GetXpoTypeInfoSource() => null; }
}
