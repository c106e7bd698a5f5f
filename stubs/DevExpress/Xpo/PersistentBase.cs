// Stand-in for DevExpress XPO persistent objects: PersistentBase, XPBaseObject, XPCustomObject and BaseObject.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.Xpo.Metadata;

namespace DevExpress.Xpo {
    public interface IXPSimpleObject {
        Session Session { get; }
        XPClassInfo ClassInfo { get; }
    }

    public abstract class PersistentBase : IXPSimpleObject, INotifyPropertyChanged {
        static readonly Dictionary<(Type, string), CriteriaOperator> aliases = new Dictionary<(Type, string), CriteriaOperator>();
        static readonly Dictionary<string, CriteriaOperator> expressions = new Dictionary<string, CriteriaOperator>();
        internal Session session;
        XPClassInfo classInfo;
        Dictionary<string, XPBaseCollection> collections;
        internal bool isLoading, isDeleted, isNew, storeDeleted;
        internal long loadedVersion;
        internal Dictionary<string, string> lists;   // many-to-many keys as last read from the store

        protected PersistentBase(Session session) {
            this.session = session ?? Session.DefaultSession;
            if (this.session.st.loadNext) { this.session.st.loadNext = false; isLoading = true; return; }
            this.session.RegisterNew(this);
            AfterConstruction();
        }

        [Browsable(false)] public Session Session => session;
        [Browsable(false)] public XPClassInfo ClassInfo => classInfo ?? (classInfo = XPClassInfo.Get(GetType()));
        [Browsable(false)] public bool IsLoading => isLoading;
        [Browsable(false)] public bool IsSaving => session.st.saving;
        [Browsable(false)] public bool IsDeleted => isDeleted;
        public event PropertyChangedEventHandler PropertyChanged;

        public virtual void AfterConstruction() { }
        protected virtual void OnLoaded() { }
        protected virtual void OnSaving() { }
        protected virtual void OnSaved() { }
        protected virtual void OnDeleting() { }
        protected virtual void OnDeleted() { }
        internal void Fire(int what) {
            switch (what) { case 0: OnLoaded(); break; case 1: OnSaving(); break; case 2: OnSaved(); break; case 3: OnDeleting(); break; default: OnDeleted(); break; }
        }
        protected virtual void OnChanged(string propertyName, object oldValue, object newValue) {
            if (!isLoading) session.MarkChanged(this);
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        protected bool SetPropertyValue<T>(string propertyName, ref T propertyValueHolder, T newValue) {
            var old = propertyValueHolder;
            if (Equals(old, newValue)) return false;
            propertyValueHolder = newValue;
            var m = ClassInfo.FindMember(propertyName);
            if (m != null && m.IsAssociation && !m.IsCollection) session.Relink(this, m, newValue as PersistentBase);
            OnChanged(propertyName, old, newValue);
            return true;
        }
        protected bool SetPropertyValue(string propertyName, ref object propertyValueHolder, object newValue) => SetPropertyValue<object>(propertyName, ref propertyValueHolder, newValue);

        protected XPCollection<T> GetCollection<T>(string propertyName) where T : class {
            if (collections == null) collections = new Dictionary<string, XPBaseCollection>();
            if (!collections.TryGetValue(propertyName, out var c))
                collections[propertyName] = c = new XPCollection<T>(session, this, ClassInfo.FindMember(propertyName));
            return (XPCollection<T>)c;
        }

        /// <summary>Evaluates the [PersistentAlias] expression of a member on this object's current state.</summary>
        public object EvaluateAlias(string memberName) {
            CriteriaOperator op;
            lock (aliases) aliases.TryGetValue((GetType(), memberName), out op);
            if (op is null) {
                var p = GetType().GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).FirstOrDefault(x => x.Name == memberName);
                var a = p?.GetCustomAttribute<PersistentAliasAttribute>(true) ?? throw new ArgumentException($"{GetType().FullName}.{memberName} has no PersistentAlias.");
                op = CriteriaOperator.Parse(a.AliasExpression);
                lock (aliases) aliases[(GetType(), memberName)] = op;
            }
            return CriteriaEvaluator.Evaluate(op, this);
        }
        public object Evaluate(CriteriaOperator expression) => CriteriaEvaluator.Evaluate(expression, this);
        public object Evaluate(string expression) {
            CriteriaOperator op;
            lock (expressions) expressions.TryGetValue(expression, out op);
            if (op is null) { op = CriteriaOperator.Parse(expression); lock (expressions) expressions[expression] = op; }
            return Evaluate(op);
        }
        /// <summary>
        /// Saving and deleting only go through the session, which here marks the object and writes
        /// nothing until CommitChanges.
        /// </summary>
        public virtual void Save() => session.Save(this);
        public virtual void Delete() => session.Delete(this);
        public void Reload() => session.Reload(this);
        public object GetMemberValue(string propertyName) => ClassInfo.GetMember(propertyName).GetValue(this);
        public void SetMemberValue(string propertyName, object newValue) => ClassInfo.GetMember(propertyName).SetValue(this, newValue);
    }

    public class XPBaseObject : PersistentBase {
        public XPBaseObject(Session session) : base(session) { }
    }
    /// <summary>
    /// No OptimisticLockField is declared and no concurrency check is made, unlike XPO's
    /// XPCustomObject, which keeps an optimistic-lock column.
    /// </summary>
    public class XPCustomObject : XPBaseObject {
        public XPCustomObject(Session session) : base(session) { }
    }
}

namespace DevExpress.Persistent.BaseImpl {
    using DevExpress.Xpo;
    public enum OidInitializationMode { AfterConstruction, OnSaving }

    public class BaseObject : XPCustomObject {
        Guid oid;
        public BaseObject(Session session) : base(session) { }
        public static OidInitializationMode OidInitializationMode { get; set; } = OidInitializationMode.AfterConstruction;
        [Persistent("Oid"), Key(true), Browsable(false)]
        public Guid Oid {
            get => oid;
            set { var old = oid; oid = value; OnChanged(nameof(Oid), old, value); }
        }
        public override void AfterConstruction() {
            if (OidInitializationMode == OidInitializationMode.AfterConstruction) oid = Guid.NewGuid();
            base.AfterConstruction();
        }
        protected override void OnSaving() {
            if (oid == Guid.Empty) oid = Guid.NewGuid();
            base.OnSaving();
        }
    }

    /// <summary>Sequences 1, 2, 3 ... per (type name, prefix), kept in the data layer's store.</summary>
    public static class DistributedIdGeneratorHelper {
        public static int Generate(IDataLayer idGeneratorDataLayer, string seqType, string serverPrefix) =>
            idGeneratorDataLayer.DataStore.NextSequence(seqType, serverPrefix);
    }
}
