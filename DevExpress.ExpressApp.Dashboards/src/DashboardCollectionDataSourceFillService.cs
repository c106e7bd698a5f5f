using DevExpress.DashboardCommon;

namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Creates fill information and then loads data for dashboards.
    /// </summary>
    public class DashboardCollectionDataSourceFillService : DashboardObjectDataSourceFillServiceBase {
        /// <summary>
        /// Gets or sets count of records returned by request.
        /// </summary>
        public int TopReturnedRecords { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether only persistent members are included in type infos.
        /// </summary>
        public bool ShowPersistentMembersOnly { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DashboardCollectionDataSourceFillService"/> class.
        /// </summary>
        public DashboardCollectionDataSourceFillService() : this(0) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="DashboardCollectionDataSourceFillService"/> class.
        /// </summary>
        /// <param name="topReturnedRecords">Count of records returned by request.</param>
        public DashboardCollectionDataSourceFillService(int topReturnedRecords) : this(topReturnedRecords, false) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="DashboardCollectionDataSourceFillService"/> class.
        /// </summary>
        /// <param name="topReturnedRecords">Count of records returned by request.</param>
        /// <param name="showPersistentMembersOnly">A value indicating whether only persistent members are included in type infos.</param>
        public DashboardCollectionDataSourceFillService(int topReturnedRecords, bool showPersistentMembersOnly) {
            // Zero or less means no limit; CreateDataSource applies the cap only when positive.
            TopReturnedRecords = topReturnedRecords;
            ShowPersistentMembersOnly = showPersistentMembersOnly;
        }

        /// <summary>
        /// Creates new data source for specified data type and fill parameters.
        /// </summary>
        /// <param name="objectSpace">Object space from which the dashboard fetches data.</param>
        /// <param name="targetType">Target type of the dashboard.</param>
        /// <param name="fillParameters">Fill parameters used to generate the dashboard.</param>
        /// <returns>Data to be loaded into dashboard.</returns>
        protected override object CreateDataSource(IObjectSpace objectSpace, System.Type targetType, ObjectDataSourceFillParameters fillParameters) {
            object dataSource = null;
            if(objectSpace != null && targetType != null) {
                // The collection is built with the dashboard's filter, so filtering happens in the
                // object space.
                dataSource = objectSpace.CreateCollection(targetType, fillParameters.FilterExpression);
                if (TopReturnedRecords > 0) {
                    // Applied to the raw collection before wrapping, since the proxy does not
                    // expose the limit.
                    objectSpace.SetTopReturnedObjectsCount(dataSource, TopReturnedRecords);
                }
                if (objectSpace.TypesInfo != null) {
                    // The wrapper is returned instead of the raw collection only when type info is
                    // available.
                    dataSource = new DashboardProxyCollection(objectSpace, objectSpace.TypesInfo.FindTypeInfo(targetType), dataSource, ShowPersistentMembersOnly);
                }
            }
            // Null when either the object space or the target type is null.
            return dataSource;
        }
        /// <summary>
        /// Method that performs refresh for data.
        /// </summary>
        public override void Refresh() {
            base.Refresh();
        }
    }
}
