// Stand-in for XAF's object space contracts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp {
    public interface IObjectSpace : IDisposable {
        IList<T> GetObjects<T>();
        IList<T> GetObjects<T>(CriteriaOperator criteria);
        IList GetObjects(Type objectType, CriteriaOperator criteria);
        IQueryable<T> GetObjectsQuery<T>(bool inTransaction = false);
        int GetObjectsCount(Type objectType, CriteriaOperator criteria);
        T FindObject<T>(CriteriaOperator criteria);
        object FindObject(Type objectType, CriteriaOperator criteria);
        T CreateObject<T>();
        object CreateObject(Type type);
        T GetObject<T>(T obj);
        object GetObject(object obj);
        T GetObjectByKey<T>(object key);
        object GetObjectByKey(Type objectType, object key);
        object GetKeyValue(object obj);
        object Evaluate(Type objectType, CriteriaOperator expression, CriteriaOperator criteria);
        void CommitChanges();
        void Rollback();
        void Delete(object obj);
        void Refresh();
        bool IsModified { get; }
        event EventHandler Committed;
    }
    public interface IObjectSpaceLink { IObjectSpace ObjectSpace { get; set; } }
    public interface IXafEntityObject { void OnCreated(); void OnLoaded(); void OnSaving(); }
}
