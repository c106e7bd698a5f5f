using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Linq;
using DevExpress.DashboardCommon;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Provides the base type for data source fill services.
    /// </summary>
    public abstract class DashboardObjectDataSourceFillServiceBase : IObjectDataSourceCustomFillService, IDisposable {

        /// <summary>
        /// False by default, so disposal of the dashboard data source leaves object spaces alive
        /// unless enabled.
        /// </summary>
        private bool allowObjectSpaceDisposing;
        /// <summary>
        /// One object space serves every type it knows, so several dashboard data sources can share
        /// one space.
        /// </summary>
        private List<IObjectSpace> createdObjectSpaces = new List<IObjectSpace>();
        /// <summary>
        /// One data source per target type; a new fill disposes the previous one for that type.
        /// </summary>
        private Dictionary<Type, object> createdDataSources = new Dictionary<Type, object>();

        /// <summary>
        /// Creates a data source for the specified type and fill parameters.
        /// </summary>
        /// <param name="objectSpace">An object space from which the dashboard fetches data.</param>
        /// <param name="targetType">A target type of the dashboard.</param>
        /// <param name="fillParameters">Fill parameters which were used to generate the dashboard.</param>
        /// <returns>Data to be loaded into a dashboard.</returns>
        protected abstract object CreateDataSource(IObjectSpace objectSpace, Type targetType, ObjectDataSourceFillParameters fillParameters);
        /// <summary>
        /// Creates a new empty dashboard or loads an existing dashboard and fills its data source.
        /// </summary>
        /// <param name="dataSource">Dashboard data source.</param>
        /// <param name="fillParameters">Fill parameters which are used to generate the dashboard.</param>
        /// <returns>Data to be loaded into a dashboard.</returns>
        public object GetData(DashboardObjectDataSource dataSource, ObjectDataSourceFillParameters fillParameters) {
            // Detaching before attaching keeps the handler attached once across repeated fills of
            // the same source.
            SubscribeDataSourceWebDisposes(dataSource);
            // Assumes the data source holds a Type; anything else yields null, which
            // GetObjectSpace rejects.
            Type targetType = dataSource.DataSource as Type;
            // Disposes the previous data source for this type before its replacement is created.
            DisposeDataSourceStorage(targetType);
            IObjectSpace objectSpace = GetObjectSpace(targetType);
            // Registers enum captions for this type before data is built, so GetEnumCaption can
            // resolve them.
            GetEnumCaptionOperator.RegisterEnums(objectSpace.TypesInfo.FindTypeInfo(targetType));
            object result = CreateDataSource(objectSpace, targetType, fillParameters);
            // Enumerates once so the collection loads now rather than when the dashboard reads it.
            ForceLoad(result);
            // The result is recorded for later disposal only when the dashboard reports its
            // storage was created.
            fillParameters.DataSourceStorageCreated = () => {
                createdDataSources[targetType] = result;
                OnDataSourceStorageCreated(objectSpace);
            };
            return result;
        }
        private void DisposeDataSourceStorage(Type dataSource) {
            object result;
            // A missing key leaves result null and nothing is disposed.
            createdDataSources.TryGetValue(dataSource, out result);
            IDisposable disposableObject = result as IDisposable;
            if(disposableObject != null) {
                disposableObject.Dispose();
            }
        }
        /// <summary>
        /// Called when a data source storage is created.
        /// </summary>
        /// <param name="objectSpace">An object space from which the dashboard fetches data.</param>
        protected virtual void OnDataSourceStorageCreated(IObjectSpace objectSpace) { }
        /// <summary>
        /// Returns an object space for the specified type.
        /// </summary>
        /// <param name="objectType">An object type for which the object space is returned.</param>
        /// <returns>An object space.</returns>
        protected IObjectSpace GetObjectSpace(Type objectType) {
            Guard.ArgumentNotNull(objectType, "objectType");
            IObjectSpace result = null;
            // Returns the first earlier space that knows the type, in creation order.
            foreach(IObjectSpace objectSpace in createdObjectSpaces) {
                if (objectSpace.IsKnownType(objectType)) {
                    result = objectSpace;
                    break;
                }
            }
            if(result == null) {
                result = CreateObjectSpace(objectType);
                // Every created space is kept until Dispose, which disposes them all.
                createdObjectSpaces.Add(result);
            }
            return result;
        }
        /// <summary>
        /// Returns a new object space based a data type.
        /// </summary>
        /// <param name="objectType">A data type.</param>
        /// <returns>A new object space which contains the specified data type.</returns>
        protected virtual IObjectSpace CreateObjectSpace(Type objectType) {
            return DashboardsModule.DataProvider.CreateObjectSpace(objectType);
        }
        /// <summary>
        /// Uninitializes all data sources, object-spaces and other internal objects.
        /// </summary>
        public virtual void Dispose() {
            foreach(object obj in createdDataSources.Values) {
                (obj as IDisposable)?.Dispose();
            }
            createdDataSources.Clear();
            foreach(IObjectSpace objectSpace in createdObjectSpaces) {
                objectSpace.Dispose();
            }
            createdObjectSpaces.Clear();
        }
        /// <summary>
        /// Performs a data refresh.
        /// </summary>
        public virtual void Refresh() {
            foreach(IObjectSpace os in createdObjectSpaces) {
                os.Refresh();
            }
        }
        private void ForceLoad(object result) {
            IEnumerable enumerable = result as IEnumerable;
            if(enumerable != null) {
                // Only obtaining the enumerator triggers loading; no items are read here.
                enumerable.GetEnumerator();
            }
        }
        private void SubscribeDataSourceWebDisposes(DashboardObjectDataSource dataSource) {
            dataSource.Disposed -= new EventHandler(DataSource_Disposed);
            dataSource.Disposed += new EventHandler(DataSource_Disposed);
        }
        private void DataSource_Disposed(object sender, EventArgs e) {
            if(AllowObjectSpaceDisposing) {
                // Disposes all shared spaces and sources, including those used by other data
                // sources of this service.
                Dispose();
            }
        }
        /// <summary>
        /// Gets or sets a value indicating whether dashboard ObjectSpace is allowed to be disposed.
        /// </summary>
        public bool AllowObjectSpaceDisposing {
            get { return allowObjectSpaceDisposing; }
            set { allowObjectSpaceDisposing = value; }
        }
    }
    /// <summary>
    /// Creates fill information and then loads data for dashboards.
    /// </summary>
    public class DashboardViewDataSourceFillService : DashboardObjectDataSourceFillServiceBase {
        /// <summary>
        /// Creates new data source for specified data type and fill parameters.
        /// </summary>
        /// <param name="objectSpace">Object space from which the dashboard fetches data.</param>
        /// <param name="targetType">Target type of the dashboard.</param>
        /// <param name="fillParameters">Fill parameters used to generate the dashboard.</param>
        /// <returns>Data to be loaded into dashboard.</returns>
        protected override object CreateDataSource(IObjectSpace objectSpace, Type targetType, ObjectDataSourceFillParameters fillParameters) {
            object dataSource = null;
            if (objectSpace != null && targetType != null) {
                List<DataViewExpression> viewProperties = new List<DataViewExpression>();
                ITypeInfo typeInfo = objectSpace.TypesInfo.FindTypeInfo(targetType);
                foreach (string member in fillParameters.DataFields) {
                    // Each field is paired with a computed name so media data members bind to
                    // their view property.
                    viewProperties.Add(new DataViewExpression(member, CalcViewFieldName(member, typeInfo)));
                }
                // Returns a data view holding only the requested fields, filtered by the
                // dashboard's expression.
                dataSource = objectSpace.CreateDataView(targetType, viewProperties, fillParameters.FilterExpression, null);
            }
            return dataSource;
        }

        private string CalcViewFieldName(string fieldName, ITypeInfo typeInfo) {
            string result = fieldName;
            if (typeInfo != null) {
                IMemberInfo memberInfo = typeInfo.FindMember(result);
                MediaDataObjectAttribute mediaDataObjectAttribute = memberInfo?.MemberTypeInfo.FindAttribute<MediaDataObjectAttribute>();
                if (mediaDataObjectAttribute != null) {
                    // Example: member Photo with binding property Image gives the name
                    // Photo.Image.
                    result = memberInfo.Name + "." + mediaDataObjectAttribute.MediaDataDataViewBindingProperty;
                }
            }
            return result;
        }
    }
}
