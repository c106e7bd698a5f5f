using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Defines a standard view that is used to view a dashboard.
    /// </summary>
    [DomainLogic(typeof(IModelDashboardNavigationItem))]
    public static class ModelDashboardNavigationItemDomainLogic {
        /// <summary>
        /// Returns a standard view that is used to view a dashboard (DashboardViewer_DetailView).
        /// </summary>
        public static IModelView Get_View(IModelDashboardNavigationItem navigationItem) {
            // Returns null if the DashboardViewer_DetailView node is absent from the model.
            return navigationItem.Application.Views[DashboardsModule.DashboardDetailViewName];
        }
    }
}
