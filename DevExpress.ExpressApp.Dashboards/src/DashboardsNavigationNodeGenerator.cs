/*
 * Adds a navigation item for the dashboard data class's default list view while the model's
 * navigation items are generated. It does nothing if the module's GenerateNavigationItem is off or
 * if the class already names a navigation group through NavigationItemAttribute.
 */
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Model.NodeGenerators;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Generates a navigation item for a dashboard data class, if a navigation group is not defined in the dashboard data properties.
    /// </summary>
    public class DashboardsNavigationNodeGenerator : ModelNodesGeneratorUpdater<NavigationItemNodeGenerator> {
        private readonly DashboardsModule module;
        /// <summary>
        /// Returns true only when the attribute exists, marks the class as a navigation item and
        /// names a non-empty group. A NavigationItem attribute without a group name still lets the
        /// default item be generated.
        /// </summary>
        private bool IsNavigationGroupDefined(IModelClass dataModelClass) {
            NavigationItemAttribute navigationItemAttribute = dataModelClass.TypeInfo.FindAttribute<NavigationItemAttribute>();
            return navigationItemAttribute != null && navigationItemAttribute.IsNavigationItem && !string.IsNullOrEmpty(navigationItemAttribute.GroupName);
        }
        public override void UpdateNode(ModelNode node) {
            IModelApplication modelApplication = node.Application;
            IModelClass dataModelClass = modelApplication.BOModel.GetClass(module.DashboardDataType);
            if (dataModelClass != null && module.GenerateNavigationItem && !IsNavigationGroupDefined(dataModelClass)) {
                IModelListView defaultListView = dataModelClass.DefaultListView;
                // Without a default list view, the shortcut gets an empty view ID instead of
                // failing on null.
                string viewID = defaultListView != null ? defaultListView.Id : string.Empty;
                ShowNavigationItemController.GenerateNavigationItem(modelApplication, new ViewShortcut(viewID, null), "Reports",
                    "Dashboards", "Dashboards");
            }
        }
        public DashboardsNavigationNodeGenerator(DashboardsModule module) {
            this.module = module;
        }
    }
}
