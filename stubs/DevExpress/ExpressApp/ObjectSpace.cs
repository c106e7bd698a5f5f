// Stand-in for XAF's object space contracts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.DC;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp {
    public interface IObjectSpace : IDisposable {
        IList<T> GetObjects<T>();
        IList<T> GetObjects<T>(CriteriaOperator criteria);
        IList GetObjects(Type objectType, CriteriaOperator criteria);
        IQueryable<T> GetObjectsQuery<T>(bool inTransaction = false);
        int GetObjectsCount(Type objectType, CriteriaOperator criteria);
        T FindObject<T>(CriteriaOperator criteria);
        T FindObject<T>(CriteriaOperator criteria, bool inTransaction);
        object FindObject(Type objectType, CriteriaOperator criteria);
        object FindObject(Type objectType, CriteriaOperator criteria, bool inTransaction);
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
        /// <summary>The new, changed and deleted objects that a commit would write.</summary>
        IList ModifiedObjects { get; }
        bool IsNewObject(object obj);
        bool IsDeletedObject(object obj);
        ITypesInfo TypesInfo { get; }
        bool IsKnownType(Type type);
        string GetKeyValueAsString(object obj);
        object CreateCollection(Type objectType, CriteriaOperator criteria);
        void SetTopReturnedObjectsCount(object collection, int topReturnedObjects);
        object CreateDataView(Type objectType, IList<DataViewExpression> expressions, CriteriaOperator criteria, IList<SortProperty> sorting);
        /// <summary>Raised before a commit; a handler may cancel it or throw (validation).</summary>
        event EventHandler<CancelEventArgs> Committing;
        event EventHandler Committed;
    }
    public class DataViewExpression {
        public DataViewExpression(string expression, string name) { Expression = expression; Name = name; }
        public string Expression { get; } public string Name { get; }
    }
    public interface IObjectSpaceLink { IObjectSpace ObjectSpace { get; set; } }
    public interface IXafEntityObject { void OnCreated(); void OnLoaded(); void OnSaving(); }
}
