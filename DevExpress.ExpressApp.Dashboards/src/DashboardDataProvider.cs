using System;
using System.ComponentModel.Design;
using DevExpress.DashboardCommon;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Provides data for Dashboards from collections and business objects.
    /// </summary>
    public class DashboardDataProvider {
        /// <summary>
        /// Gets or sets the application context required to generate data for dashboards.
        /// </summary>
        public virtual XafApplication ContextApplication {
            // Stored through a value manager under a fixed key, so the value follows the manager's
            // context rather than this instance.
            get { return ValueManager.GetValueManager<XafApplication>("DashboardDataProvider_XafApplication").Value; }
            set { ValueManager.GetValueManager<XafApplication>("DashboardDataProvider_XafApplication").Value = value; }
        }
        /// <summary>
        /// Gets or sets count of records returned by request for Dashboard.
        /// </summary>
        public int TopReturnedRecordsInDesigner { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether only persistent members are included in type infos.
        /// </summary>
        public bool ShowPersistentMembersOnly { get; set; }
        /// <summary>
        /// Create a service object that is attached to the Dashboard's data source.
        /// </summary>
        /// <param name="dashboardData">Dashboard data source.</param>
        /// <returns>Service object which  fills the specified dashboard object data source.</returns>
        protected virtual IObjectDataSourceCustomFillService CreateService(IDashboardData dashboardData) {
            // Designer service applies the record limit and persistent-only setting from this
            // provider.
            return new DashboardCollectionDataSourceFillService(TopReturnedRecordsInDesigner, ShowPersistentMembersOnly);
        }
        /// <summary>
        /// Creates a service object that is attached to the Dashboard's data source.
        /// </summary>
        /// <param name="dashboardData">Dashboard data source.</param>
        /// <returns>A service object that populates the specified dashboard object data source.</returns>
        protected virtual IObjectDataSourceCustomFillService CreateViewService(IDashboardData dashboardData) {
            // View service uses no record limit and shows all members.
            return new DashboardCollectionDataSourceFillService();
        }
        /// <summary>
        /// Creates a service object that is attached to the Dashboard's data source and registers it.
        /// </summary>
        /// <param name="serviceContainer">A service container that implements the <see cref="T:System.ComponentModel.Design.IServiceContainer"/> interface.</param>
        /// <param name="dashboardData">Dashborad Data object.</param>
        /// <returns>A service object that populates the specified dashboard object data source.</returns>
        public IObjectDataSourceCustomFillService AttachService(IServiceContainer serviceContainer, IDashboardData dashboardData) {
            IObjectDataSourceCustomFillService service = CreateService(dashboardData);
            // AddService throws if the container already holds this service type.
            serviceContainer.AddService(typeof(IObjectDataSourceCustomFillService), service);
            return service;
        }
        /// <summary>
        /// Creates a service object that is attached to the Dashboard's data source and registers it.
        /// </summary>
        /// <param name="serviceContainer">A service container that implements the <see cref="T:System.ComponentModel.Design.IServiceContainer"/> interface.</param>
        /// <param name="dashboardData">Dashborad Data object.</param>
        /// <returns>A service object that populates the specified dashboard object data source.</returns>
        public IObjectDataSourceCustomFillService AttachViewService(IServiceContainer serviceContainer, IDashboardData dashboardData) {
            IObjectDataSourceCustomFillService service = CreateViewService(dashboardData);
            serviceContainer.AddService(typeof(IObjectDataSourceCustomFillService), service);
            return service;
        }
        /// <summary>
        /// Creates an object space for a given class.
        /// </summary>
        /// <param name="type">An object type for which an object space is created.</param>
        /// <returns>An object space which provides data.</returns>
        public virtual IObjectSpace CreateObjectSpace(System.Type type) {
            // Fails with an argument error when no application context has been set.
            Guard.ArgumentNotNull(ContextApplication, "Application");
            IObjectSpace result = ContextApplication.CreateObjectSpace(type);
            // A null type skips the check; an unknown type disposes the new space before throwing.
            if (type != null && !result.IsKnownType(type)) {
                result.Dispose();
                throw new ArgumentException(string.Format("The '{0}' data type is not registered within the business model. ", type.FullName));
            }
            return result;
        }
    }
}
