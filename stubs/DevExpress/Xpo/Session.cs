// Stand-in for DevExpress XPO sessions: identity maps over a shared store, change tracking, commit and rollback.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.Xpo.DB;
using DevExpress.Xpo.Helpers;
using DevExpress.Xpo.Metadata;

namespace DevExpress.Xpo.Exceptions {
    public class SessionMixingException : Exception {
        public SessionMixingException(Session session, object obj) : base($"The '{obj}' object belongs to a different session.") { Session = session; Object = obj; }
        public Session Session { get; }
        public object Object { get; }
    }
}
namespace DevExpress.Xpo {
    public enum PersistentCriteriaEvaluationBehavior { BeforeTransaction, InTransaction }
    public interface IObjectLayer { }
    public class SimpleObjectLayer : IObjectLayer { }
    public class SessionObjectLayer : IObjectLayer {
        public SessionObjectLayer(Session parentSession) { ParentSession = parentSession; }
        public Session ParentSession { get; }
    }

    /// <summary>What a session knows; a nested unit of work shares its parent's.</summary>
    internal sealed class SessionState {
        public readonly Dictionary<string, PersistentBase> map = new Dictionary<string, PersistentBase>();
        public readonly Dictionary<Type, List<PersistentBase>> byType = new Dictionary<Type, List<PersistentBase>>();
        public readonly List<PersistentBase> dirty = new List<PersistentBase>();
        public readonly HashSet<PersistentBase> dirtySet = new HashSet<PersistentBase>();
        public readonly Dictionary<Type, long> synced = new Dictionary<Type, long>();
        public readonly Dictionary<(XPMemberInfo, PersistentBase), long> scanned = new Dictionary<(XPMemberInfo, PersistentBase), long>();
        // per association member: owner -> linked objects; for references also child -> owner
        public readonly Dictionary<XPMemberInfo, Dictionary<PersistentBase, List<PersistentBase>>> links = new Dictionary<XPMemberInfo, Dictionary<PersistentBase, List<PersistentBase>>>();
        public readonly Dictionary<XPMemberInfo, Dictionary<PersistentBase, PersistentBase>> owners = new Dictionary<XPMemberInfo, Dictionary<PersistentBase, PersistentBase>>();
        public readonly HashSet<(XPMemberInfo, PersistentBase)> resolved = new HashSet<(XPMemberInfo, PersistentBase)>();
        public bool saving, loadNext;
        public long stamp;
        public List<PersistentBase> Links(XPMemberInfo m, PersistentBase owner) {
            if (!links.TryGetValue(m, out var d)) links[m] = d = new Dictionary<PersistentBase, List<PersistentBase>>();
            if (!d.TryGetValue(owner, out var l)) d[owner] = l = new List<PersistentBase>();
            return l;
        }
    }

    public class Session : IDisposable {
        static Session defaultSession;
        internal readonly SessionState st;
        internal readonly InMemoryDataStore store;

        public Session() : this(XpoDefault.DataLayer) { }
        public Session(IDataLayer layer) {
            DataLayer = layer ?? throw new ArgumentNullException(nameof(layer));
            store = layer.DataStore; st = new SessionState(); ObjectLayer = new SimpleObjectLayer();
        }
        internal Session(Session parent) {
            DataLayer = parent.DataLayer; store = parent.store; st = parent.st; ObjectLayer = new SessionObjectLayer(parent);
        }
        public static Session DefaultSession => defaultSession ?? (defaultSession = new Session());
        public IDataLayer DataLayer { get; }
        public IObjectLayer ObjectLayer { get; }
        public bool IsDisposed { get; private set; }
        public virtual void Dispose() { IsDisposed = true; }

        public XPClassInfo GetClassInfo(Type classType) => XPClassInfo.Get(classType);
        public XPClassInfo GetClassInfo(object theObject) => theObject is Type t ? XPClassInfo.Get(t) : XPClassInfo.Get(theObject.GetType());
        public XPClassInfo GetClassInfo<T>() => XPClassInfo.Get(typeof(T));
        public object GetKeyValue(object theObject) => GetClassInfo(theObject).KeyProperty?.GetValue(theObject);
        public bool IsNewObject(object theObject) => theObject is PersistentBase p && p.isNew;
        public bool IsObjectToSave(object theObject) => theObject is PersistentBase p && st.dirtySet.Contains(p);
        public bool IsObjectToDelete(object theObject) => theObject is PersistentBase p && p.isDeleted && st.dirtySet.Contains(p);
        public ICollection GetObjectsToSave() => st.dirty.Where(p => !(p.isNew && p.isDeleted)).ToList();
        public ICollection GetObjectsToDelete() => st.dirty.Where(p => p.isDeleted && !p.isNew).ToList();

        // ---- queries
        /// <summary>The session's objects of a type after taking in the store's rows: InTransaction gives stored and new,
        /// not deleted; BeforeTransaction gives those stored and not deleted in the store.</summary>
        internal IEnumerable<PersistentBase> Objects(Type type, bool inTransaction, bool selectDeleted = false) {
            Sync(type);
            return st.byType.Where(kv => type.IsAssignableFrom(kv.Key)).SelectMany(kv => kv.Value).ToList()
                .Where(o => selectDeleted ? !(o.isNew && o.isDeleted) : inTransaction ? !o.isDeleted : !o.isNew && !o.storeDeleted);
        }
        internal List<object> Select(Type type, CriteriaOperator criteria, bool inTransaction, SortingCollection sorting = null, int top = 0, bool selectDeleted = false) {
            var r = Objects(type, inTransaction, selectDeleted).Where(o => criteria is null || CriteriaEvaluator.Fit(criteria, o)).Cast<object>();
            r = SortingCollection.Sort(r, sorting);
            return (top > 0 ? r.Take(top) : r).ToList();
        }
        public T FindObject<T>(CriteriaOperator criteria) => (T)FindObject(typeof(T), criteria);
        public T FindObject<T>(PersistentCriteriaEvaluationBehavior behavior, CriteriaOperator criteria) => (T)FindObject(behavior, typeof(T), criteria);
        public object FindObject(Type classType, CriteriaOperator criteria) => FindObject(PersistentCriteriaEvaluationBehavior.BeforeTransaction, classType, criteria);
        public object FindObject(XPClassInfo classInfo, CriteriaOperator criteria) => FindObject(classInfo.ClassType, criteria);
        public object FindObject(PersistentCriteriaEvaluationBehavior behavior, XPClassInfo classInfo, CriteriaOperator criteria) => FindObject(behavior, classInfo.ClassType, criteria);
        public object FindObject(PersistentCriteriaEvaluationBehavior behavior, Type classType, CriteriaOperator criteria) =>
            Select(classType, criteria, behavior == PersistentCriteriaEvaluationBehavior.InTransaction, null, 1).FirstOrDefault();
        /// <summary>
        /// The force argument is ignored here, whereas in XPO it makes the query go to the data
        /// store instead of reusing loaded results. Rows are taken in again only when the store's
        /// version has moved since the last Sync of that type.
        /// </summary>
        public ICollection GetObjects(XPClassInfo classInfo, CriteriaOperator criteria, SortingCollection sorting, int topSelectedRecords, bool selectDeleted, bool force) =>
            Select(classInfo.ClassType, criteria, false, sorting, topSelectedRecords, selectDeleted);
        public ICollection GetObjectsInTransaction(XPClassInfo classInfo, CriteriaOperator criteria, SortingCollection sorting) =>
            Select(classInfo.ClassType, criteria, true, sorting);
        /// <summary>A top-level aggregate (e.g. SUM(Amount)) over the stored objects that fit the criteria.</summary>
        public object Evaluate(Type objectType, CriteriaOperator expression, CriteriaOperator criteria) =>
            CriteriaEvaluator.EvaluateOver(expression, Select(objectType, criteria, false));
        public XPQuery<T> Query<T>() => new XPQuery<T>(this);

        public T GetObjectByKey<T>(object id) => (T)GetObjectByKey(typeof(T), id);
        public object GetObjectByKey(XPClassInfo classInfo, object id) => GetObjectByKey(classInfo.ClassType, id);
        public object GetObjectByKey(Type classType, object id) {
            var keyMember = XPClassInfo.Get(classType).KeyProperty;
            if (id == null || keyMember == null) return null;
            var key = XpoValues.Format(XpoValues.Coerce(id, keyMember.MemberType));
            foreach (var r in store.RowsOfKey(classType, key)) { var o = Load(r); if (o != null && !o.isDeleted) return o; }
            return st.byType.Where(kv => classType.IsAssignableFrom(kv.Key)).SelectMany(kv => kv.Value).ToList()
                .FirstOrDefault(o => o.isNew && !o.isDeleted && XpoValues.Format(keyMember.GetValue(o)) == key);
        }

        // ---- loading
        void Sync(Type type) {
            var v = store.Version;
            if (st.synced.TryGetValue(type, out var sv) && sv == v) return;
            foreach (var r in store.RowsOf(type)) Load(r);
            st.synced[type] = v;
        }
        internal PersistentBase Load(StoredObject row) {
            if (row == null) return null;
            if (st.map.TryGetValue(row.Type + "|" + row.Key, out var o)) {
                if (o.loadedVersion < row.Version && !st.dirtySet.Contains(o)) Fill(o, row);
                return o;
            }
            var t = XPClassInfo.FindType(row.Type);
            if (t == null) return null;
            st.loadNext = true;
            try { o = (PersistentBase)Activator.CreateInstance(t, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { this }, null); }
            finally { st.loadNext = false; }
            st.map[row.Type + "|" + row.Key] = o;
            AddToType(o);
            Fill(o, row);
            return o;
        }
        internal PersistentBase LoadRef(string text) {
            int i = text?.LastIndexOf('|') ?? -1;
            return i < 0 ? null : Load(store.Find(text.Substring(0, i), text.Substring(i + 1)));
        }
        void Fill(PersistentBase o, StoredObject row) {
            var ci = o.ClassInfo;
            o.isLoading = true;
            try {
                o.loadedVersion = row.Version;
                o.isDeleted = o.storeDeleted = row.Deleted;
                foreach (var m in ci.PersistentProperties) {
                    if (m is Metadata.Helpers.ServiceField) continue;
                    if (!row.Values.TryGetValue(m.Name, out var s) && m.IsKey) s = row.Key;
                    m.SetValue(o, m.ReferenceType != null ? LoadRef(s) : XpoValues.Parse(s, m.MemberType));
                }
                o.lists = null;
                foreach (var m in ci.CollectionProperties.Where(m => m.IsManyToMany)) {
                    Unresolve(o, m);
                    if (row.Values.TryGetValue(m.Name, out var s)) (o.lists ?? (o.lists = new Dictionary<string, string>()))[m.Name] = s;
                }
            } finally { o.isLoading = false; }
            st.stamp++;
            o.Fire(0);
        }
        void AddToType(PersistentBase o) {
            if (!st.byType.TryGetValue(o.GetType(), out var l)) st.byType[o.GetType()] = l = new List<PersistentBase>();
            l.Add(o);
        }

        // ---- change tracking
        internal void RegisterNew(PersistentBase o) { o.isNew = true; AddToType(o); MarkChanged(o); }
        internal void MarkChanged(PersistentBase o) { if (st.dirtySet.Add(o)) st.dirty.Add(o); st.stamp++; }
        /// <summary>
        /// Save only marks the object as changed, even on a plain Session, whereas XPO's Session
        /// outside an explicit transaction writes the object to the store at once. Here nothing
        /// reaches the store before CommitChanges.
        /// </summary>
        public virtual void Save(object theObject) { if (theObject is PersistentBase p && !p.isLoading) MarkChanged(p); }
        public void Delete(ICollection objects) { foreach (var o in objects.Cast<object>().ToList()) Delete(o); }
        /// <summary>Deferred deletion: OnDeleting, the GCRecord mark, aggregated members deleted too, many-to-many links dropped.</summary>
        public virtual void Delete(object theObject) {
            // As with Save, the deletion only sets the mark in the session's state and is written
            // at the next CommitChanges, whereas XPO's plain Session outside a transaction deletes
            // at once.
            if (!(theObject is PersistentBase o) || o.isDeleted) return;
            o.Fire(3);
            SetDeleted(o, true);
            foreach (var m in o.ClassInfo.Members.Where(x => x.IsAggregated || x.IsManyToMany).ToList()) {
                if (m.IsManyToMany) foreach (var x in Linked(o, m).ToList()) Link(o, m, x, false);
                else if (m.IsCollection) foreach (var c in ((IEnumerable)m.GetValue(o)).OfType<PersistentBase>().ToList()) c.Delete();
                else if (m.ReferenceType != null) (m.GetValue(o) as PersistentBase)?.Delete();
            }
            o.Fire(4);
        }
        internal void SetDeleted(PersistentBase o, bool deleted) { o.isDeleted = deleted; MarkChanged(o); }
        public void Reload(object theObject) {
            if (!(theObject is PersistentBase o) || o.isNew) return;
            if (st.dirtySet.Remove(o)) st.dirty.Remove(o);
            var row = store.Find(o.ClassInfo.FullName, XpoValues.Format(GetKeyValue(o)));
            if (row != null) Fill(o, row);
        }

        // ---- associations
        /// <summary>Moves a child to the collection of its new owner, for a reference member with an association.</summary>
        internal void Relink(PersistentBase child, XPMemberInfo member, PersistentBase owner) {
            if (!st.owners.TryGetValue(member, out var d)) st.owners[member] = d = new Dictionary<PersistentBase, PersistentBase>();
            d.TryGetValue(child, out var old);
            if (old == owner) return;
            if (old != null) st.Links(member, old).Remove(child);
            if (owner != null) { st.Links(member, owner).Add(child); d[child] = owner; } else d.Remove(child);
            st.stamp++;
        }
        /// <summary>The children whose reference (member) points at owner: stored rows are loaded first.</summary>
        internal IEnumerable<PersistentBase> Children(PersistentBase owner, XPMemberInfo member) {
            var v = store.Version;
            if (!owner.isNew && (!st.scanned.TryGetValue((member, owner), out var sv) || sv != v)) {
                foreach (var c in st.Links(member, owner).ToList()) Load(store.Find(c.ClassInfo.FullName, XpoValues.Format(GetKeyValue(c))));
                foreach (var r in store.Referrers(member.Owner.ClassType, member.Name, XpoValues.Format(owner)))
                    if (Load(r) is PersistentBase c && member.GetValue(c) == owner) Relink(c, member, owner);
                st.scanned[(member, owner)] = v;
            }
            return st.Links(member, owner).Where(c => !c.isDeleted).ToList();
        }
        internal IEnumerable<PersistentBase> Linked(PersistentBase owner, XPMemberInfo member) {
            Resolve(owner, member);
            return st.Links(member, owner).Where(c => !c.isDeleted).ToList();
        }
        void Resolve(PersistentBase o, XPMemberInfo m) {
            if (!st.resolved.Add((m, o)) || o.lists == null || !o.lists.TryGetValue(m.Name, out var s) || s == null) return;
            var other = m.GetAssociatedMember();
            foreach (var part in s.Split('\n')) {
                var x = LoadRef(part);
                if (x == null) continue;
                var l = st.Links(m, o); if (!l.Contains(x)) l.Add(x);
                l = st.Links(other, x); if (!l.Contains(o)) l.Add(o);
            }
        }
        void Unresolve(PersistentBase o, XPMemberInfo m) {
            if (!st.resolved.Remove((m, o))) return;
            var l = st.Links(m, o);
            foreach (var x in l) st.Links(m.GetAssociatedMember(), x).Remove(o);
            l.Clear();
        }
        /// <summary>Adds or removes a many-to-many link on both sides.</summary>
        internal void Link(PersistentBase o, XPMemberInfo m, PersistentBase x, bool add) {
            var other = m.GetAssociatedMember();
            Resolve(o, m); Resolve(x, other);
            List<PersistentBase> a = st.Links(m, o), b = st.Links(other, x);
            if (add) { if (!a.Contains(x)) a.Add(x); if (!b.Contains(o)) b.Add(o); } else { a.Remove(x); b.Remove(o); }
            MarkChanged(o); MarkChanged(x);
        }

        // ---- commit
        /// <summary>OnSaving for each new, changed or deleted object (and those that OnSaving touches), then one write of them all, then OnSaved.</summary>
        public virtual void CommitChanges() {
            var done = new HashSet<PersistentBase>();
            List<PersistentBase> list;
            long version;
            st.saving = true;
            try {
                for (bool more = true; more;) {
                    more = false;
                    foreach (var o in st.dirty.ToList()) if (done.Add(o)) { more = true; if (!(o.isNew && o.isDeleted)) o.Fire(1); }
                }
                list = st.dirty.Where(o => !(o.isNew && o.isDeleted) && o.ClassInfo.IsPersistent).ToList();
                foreach (var o in list) foreach (var m in o.ClassInfo.ObjectProperties) ThrowIfObjectFromDifferentSession(m.GetValue(o));
                lock (store) {
                    foreach (var o in list.Where(o => o.isNew)) AssignKey(o);
                    var rows = list.Select(MakeRow).ToList();
                    // No version check is made before the write, whereas XPO throws a
                    // LockingException for a class with optimistic locking when another session
                    // changed the row since it was loaded.
                    if (rows.Count > 0) store.Apply(rows);
                    version = store.Version;
                }
                foreach (var o in list) {
                    if (o.isNew) st.map[o.ClassInfo.FullName + "|" + XpoValues.Format(GetKeyValue(o))] = o;
                    o.isNew = false; o.storeDeleted = o.isDeleted; o.loadedVersion = version;
                }
                foreach (var o in st.dirty.Where(o => o.isNew && o.isDeleted)) Forget(o);
                st.dirty.Clear(); st.dirtySet.Clear(); st.stamp++;
            } finally { st.saving = false; }
            foreach (var o in list) o.Fire(2);
        }
        void AssignKey(PersistentBase o) {
            var k = o.ClassInfo.KeyProperty ?? throw new InvalidOperationException($"{o.ClassInfo.FullName} has no key.");
            var v = k.GetValue(o);
            if (v is Guid g && g == Guid.Empty) k.SetValue(o, Guid.NewGuid());
            else if ((v is int || v is long) && Convert.ToInt64(v) == 0) k.SetValue(o, store.NextKey(o.ClassInfo.FullName));
        }
        StoredObject MakeRow(PersistentBase o) {
            var ci = o.ClassInfo;
            var r = new StoredObject { Type = ci.FullName, Key = XpoValues.Format(GetKeyValue(o)), Deleted = o.isDeleted };
            foreach (var m in ci.PersistentProperties)
                if (!m.IsKey && !(m is Metadata.Helpers.ServiceField)) { var s = XpoValues.Format(m.GetValue(o)); if (s != null) r.Values[m.Name] = s; }
            foreach (var m in ci.CollectionProperties.Where(m => m.IsManyToMany)) {
                string s = null;
                if (st.resolved.Contains((m, o))) s = string.Join("\n", st.Links(m, o).Where(x => !x.isDeleted).Select(XpoValues.Format));
                else o.lists?.TryGetValue(m.Name, out s);
                if (!string.IsNullOrEmpty(s)) r.Values[m.Name] = s;
            }
            return r;
        }
        /// <summary>Drops the session's changes: new objects are forgotten, the others are read again from the store.</summary>
        public virtual void RollbackTransaction() {
            var list = st.dirty.ToList();
            st.dirty.Clear(); st.dirtySet.Clear();
            foreach (var o in list.Where(o => o.isNew)) Forget(o);
            foreach (var o in list.Where(o => !o.isNew)) Reload(o);
            st.stamp++;
        }
        void Forget(PersistentBase o) {
            o.isDeleted = true;
            if (st.byType.TryGetValue(o.GetType(), out var l)) l.Remove(o);
            foreach (var m in o.ClassInfo.Members.Where(m => m.IsAssociation)) {
                if (!m.IsCollection) Relink(o, m, null);
                else if (m.IsManyToMany) foreach (var x in st.Links(m, o).ToList()) st.Links(m.GetAssociatedMember(), x).Remove(o);
            }
        }
        /// <summary>An object of another session (not this one nor its nested units of work) may not be referenced here.</summary>
        public void ThrowIfObjectFromDifferentSession(object obj) { if (obj is PersistentBase p && p.session.st != st) throw new Exceptions.SessionMixingException(this, obj); }
        /// <summary>
        /// The body is empty here, whereas in XPO it starts an explicit transaction that
        /// CommitTransaction or RollbackTransaction ends.
        /// </summary>
        public void BeginTransaction() { }
        public void CommitTransaction() => CommitChanges();
        public NestedUnitOfWork BeginNestedUnitOfWork() => new NestedUnitOfWork(this);
    }

    public class UnitOfWork : Session {
        public UnitOfWork() { }
        public UnitOfWork(IDataLayer layer) : base(layer) { }
        internal UnitOfWork(Session parent) : base(parent) { }
    }

    /// <summary>A unit of work over a parent session; it shares the parent's objects, so its commit hands them to the parent.</summary>
    public class NestedUnitOfWork : UnitOfWork {
        public NestedUnitOfWork(Session parent) : base(parent) { Parent = parent; }
        public Session Parent { get; }
        /// <summary>
        /// The nested unit of work shares its parent's state, so its commit only hands over the
        /// session of the objects it created. Nothing is written to the store until the parent
        /// commits, and OnSaving and OnSaved are not raised here.
        /// </summary>
        public override void CommitChanges() { foreach (var o in st.dirty.Where(o => o.session == this)) o.session = Parent; }
        /// <summary>
        /// Both methods return the same instance, unlike XPO, where a nested unit of work holds its
        /// own copies and these calls give the object's counterpart in the nested or the parent
        /// session.
        /// </summary>
        public T GetNestedObject<T>(T obj) => obj;
        public T GetParentObject<T>(T obj) => obj;
    }
}
