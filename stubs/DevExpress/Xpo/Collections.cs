// Stand-in for DevExpress XPO collections and LINQ: XPCollection (association or query), XPQuery, sorting.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using DevExpress.Data.Filtering;
using DevExpress.Xpo.DB;
using DevExpress.Xpo.Metadata;

namespace DevExpress.Xpo.DB {
    public enum SortingDirection { Ascending, Descending }
}

namespace DevExpress.Xpo {
    /// <summary>
    /// An association collection (the objects whose reference of the same association points at the owner, or the
    /// many-to-many partners) or, without owner, the session's objects of a type; filtered by Criteria in memory.
    /// </summary>
    public abstract class XPBaseCollection : IList {
        readonly PersistentBase owner;
        readonly XPMemberInfo member;
        readonly Type objectType;
        readonly List<object> extra = new List<object>();
        CriteriaOperator criteria;
        SortingCollection sorting;
        List<object> items;
        long stamp = -1, version = -1;

        internal XPBaseCollection(Session session, Type objectType, CriteriaOperator criteria, PersistentBase owner, XPMemberInfo member) {
            Session = session; this.objectType = objectType; this.criteria = criteria; this.owner = owner; this.member = member;
        }
        public Session Session { get; }
        public XPClassInfo ObjectClassInfo => XPClassInfo.Get(objectType);
        public CriteriaOperator Criteria { get => criteria; set { criteria = value; items = null; } }
        public SortingCollection Sorting { get => sorting; set { sorting = value; items = null; } }
        /// <summary>
        /// XPO loads a collection from the database and keeps it until Reload, but this stub
        /// rebuilds the list whenever the session's stamp or the store's version has moved since
        /// the last build. Objects committed or changed elsewhere therefore show up without a
        /// Reload.
        /// </summary>
        internal List<object> Items {
            get {
                if (items != null && stamp == Session.st.stamp && version == Session.store.Version) return items;
                IEnumerable<object> src = Enumerable.Empty<object>();
                if (member?.IsAssociation == true) {
                    if (member.IsManyToMany) src = Session.Linked(owner, member);
                    else if (member.GetAssociatedMember() is XPMemberInfo r) src = Session.Children(owner, r);
                } else if (owner == null) src = Session.Objects(objectType, true);
                var all = src.Concat(extra.Where(o => !(o is PersistentBase p && p.IsDeleted))).Distinct().Where(o => criteria is null || CriteriaEvaluator.Fit(criteria, o));
                items = SortingCollection.Sort(all, sorting).ToList();
                stamp = Session.st.stamp; version = Session.store.Version;
                return items;
            }
        }
        public int Count => Items.Count;
        public void Reload() => items = null;
        /// <summary>Adds an object: for an association this sets the object's reference (or both many-to-many sides).</summary>
        public int BaseAdd(object newObject) {
            var r = member?.GetAssociatedMember();
            if (newObject is PersistentBase p && r != null) {
                if (member.IsManyToMany) Session.Link(owner, member, p, true);
                else r.SetValue(p, owner);
            } else if (!extra.Contains(newObject)) extra.Add(newObject);
            items = null; Changed?.Invoke(this, EventArgs.Empty);
            return Items.IndexOf(newObject);
        }
        public bool BaseRemove(object theObject) {
            bool had = Items.Contains(theObject);
            var r = member?.GetAssociatedMember();
            if (theObject is PersistentBase p && r != null) {
                if (member.IsManyToMany) Session.Link(owner, member, p, false);
                else if (r.GetValue(p) == owner) r.SetValue(p, null);
            }
            extra.Remove(theObject);
            items = null; Changed?.Invoke(this, EventArgs.Empty);
            return had;
        }
        /// <summary>An object was added or removed (a nested list view shows it at once).</summary>
        internal event EventHandler Changed;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        object IList.this[int index] { get => Items[index]; set => throw new NotSupportedException(); }
        int IList.Add(object value) => BaseAdd(value);
        bool IList.Contains(object value) => Items.Contains(value);
        void IList.Clear() { foreach (var o in Items.ToList()) BaseRemove(o); }
        int IList.IndexOf(object value) => Items.IndexOf(value);
        void IList.Insert(int index, object value) => BaseAdd(value);
        void IList.Remove(object value) => BaseRemove(value);
        void IList.RemoveAt(int index) => BaseRemove(Items[index]);
        bool IList.IsFixedSize => false;
        bool IList.IsReadOnly => false;
        void ICollection.CopyTo(Array array, int index) => ((ICollection)Items).CopyTo(array, index);
        bool ICollection.IsSynchronized => false;
        object ICollection.SyncRoot => this;
    }

    public class XPCollection : XPBaseCollection {
        public XPCollection(Session session, Type objType) : this(session, objType, null) { }
        public XPCollection(Session session, Type objType, CriteriaOperator criteria, params SortProperty[] sortProperties) : base(session, objType, criteria, null, null) {
            if (sortProperties.Length > 0) Sorting = new SortingCollection(sortProperties);
        }
        public XPCollection(Session session, XPClassInfo classInfo, CriteriaOperator criteria) : this(session, classInfo.ClassType, criteria) { }
        public object this[int index] => Items[index];
    }

    public class XPCollection<T> : XPBaseCollection, IList<T> where T : class {
        public XPCollection(Session session) : this(session, (CriteriaOperator)null) { }
        public XPCollection(Session session, CriteriaOperator criteria, params SortProperty[] sortProperties) : base(session, typeof(T), criteria, null, null) {
            if (sortProperties.Length > 0) Sorting = new SortingCollection(sortProperties);
        }
        internal XPCollection(Session session, PersistentBase owner, XPMemberInfo member) : base(session, typeof(T), null, owner, member) { }
        public T this[int index] => (T)Items[index];
        public void Add(T newObject) => BaseAdd(newObject);
        public void AddRange(IEnumerable<T> newObjects) { foreach (var o in newObjects.ToList()) BaseAdd(o); }
        public bool Remove(T theObject) => BaseRemove(theObject);
        public bool Contains(T theObject) => Items.Contains(theObject);
        public int IndexOf(T theObject) => Items.IndexOf(theObject);
        public new IEnumerator<T> GetEnumerator() => Items.Cast<T>().GetEnumerator();
        T IList<T>.this[int index] { get => this[index]; set => throw new NotSupportedException(); }
        void IList<T>.Insert(int index, T item) => BaseAdd(item);
        void IList<T>.RemoveAt(int index) => BaseRemove(Items[index]);
        void ICollection<T>.Clear() { foreach (var o in Items.ToList()) BaseRemove(o); }
        void ICollection<T>.CopyTo(T[] array, int index) => Items.Cast<T>().ToList().CopyTo(array, index);
        bool ICollection<T>.IsReadOnly => false;
    }

    /// <summary>LINQ to objects over the session's objects of T (stored and new, not deleted; or stored only). As in a
    /// database query, a member read through a null reference gives null (or the default) instead of throwing.</summary>
    public class XPQuery<T> : IQueryable<T> {
        readonly IQueryable<T> inner;
        public XPQuery(Session session) : this(session, true) { }
        public XPQuery(Session session, bool inTransaction) {
            Session = session;
            var src = new Source(session, inTransaction).AsQueryable();
            inner = new NullSafeQuery<T>(new NullSafeProvider(src.Provider), src.Expression);
        }
        sealed class Source : IEnumerable<T> {
            readonly Session s; readonly bool tx;
            public Source(Session s, bool tx) { this.s = s; this.tx = tx; }
            public IEnumerator<T> GetEnumerator() => s.Objects(typeof(T), tx).OfType<T>().GetEnumerator();
            IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        }
        public Session Session { get; }
        public Type ElementType => typeof(T);
        public Expression Expression => inner.Expression;
        public IQueryProvider Provider => inner.Provider;
        public IEnumerator<T> GetEnumerator() => inner.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    sealed class NullSafeProvider : ExpressionVisitor, IQueryProvider {
        readonly IQueryProvider inner;
        public NullSafeProvider(IQueryProvider inner) { this.inner = inner; }
        public IQueryable CreateQuery(Expression e) => (IQueryable)Activator.CreateInstance(typeof(NullSafeQuery<>).MakeGenericType(e.Type.GetGenericArguments()[0]), this, e);
        public IQueryable<TE> CreateQuery<TE>(Expression e) => new NullSafeQuery<TE>(this, e);
        public object Execute(Expression e) => inner.Execute(Visit(e));
        public TR Execute<TR>(Expression e) => inner.Execute<TR>(Visit(e));
        internal IEnumerator<TE> Enumerate<TE>(Expression e) => inner.CreateQuery<TE>(Visit(e)).GetEnumerator();
        protected override Expression VisitMember(MemberExpression m) {
            var obj = Visit(m.Expression);
            if (obj == null || obj.Type.IsValueType || obj is ConstantExpression) return m.Update(obj);
            return Expression.Condition(Expression.Equal(obj, Expression.Constant(null, obj.Type)), Expression.Default(m.Type), m.Update(obj));
        }
    }
    sealed class NullSafeQuery<TE> : IOrderedQueryable<TE> {
        readonly NullSafeProvider provider;
        public NullSafeQuery(NullSafeProvider provider, Expression e) { this.provider = provider; Expression = e; }
        public Type ElementType => typeof(TE);
        public Expression Expression { get; }
        public IQueryProvider Provider => provider;
        public IEnumerator<TE> GetEnumerator() => provider.Enumerate<TE>(Expression);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public class SortProperty {
        public SortProperty() { }
        public SortProperty(string propertyName, SortingDirection direction) { PropertyName = propertyName; Direction = direction; }
        public string PropertyName { get; set; }
        public SortingDirection Direction { get; set; }
    }
    public class SortingCollection : List<SortProperty> {
        public SortingCollection(params SortProperty[] sortProperties) : base(sortProperties) { }
        internal static IEnumerable<object> Sort(IEnumerable<object> src, SortingCollection sorting) {
            if (sorting == null || sorting.Count == 0) return src;
            // XPO passes sorting on to the database query, but here keys are compared in memory.
            // Null sorts before any value, and keys that are not IComparable count as equal, so
            // such ties keep the source order because OrderBy is stable.
            var cmp = Comparer<object>.Create((a, b) => a == null ? (b == null ? 0 : -1) : b == null ? 1 : a is IComparable c ? c.CompareTo(b) : 0);
            IOrderedEnumerable<object> r = null;
            foreach (var sp in sorting) {
                var op = CriteriaOperator.Parse(sp.PropertyName);
                Func<object, object> key = o => CriteriaEvaluator.Evaluate(op, o);
                bool desc = sp.Direction == SortingDirection.Descending;
                r = r == null ? (desc ? src.OrderByDescending(key, cmp) : src.OrderBy(key, cmp)) : desc ? r.ThenByDescending(key, cmp) : r.ThenBy(key, cmp);
            }
            return r;
        }
    }
}
