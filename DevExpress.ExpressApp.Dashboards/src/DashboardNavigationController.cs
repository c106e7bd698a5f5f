/*
 * Ties dashboard navigation items to stored dashboard records as the navigation is built. The
 * controller hooks into the frame's ShowNavigationItemController. For each created item whose
 * model node is a dashboard navigation item, it looks up the dashboard record by title. If found,
 * the item is pointed at the dashboard detail view for that record; if not, the item is
 * deactivated.
 */
using System;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Implements functionality that allows you to navigate to a specific dashboard which is defined in a model.
    /// </summary>
    public class DashboardNavigationController : WindowController {
        /// <summary>
        /// Represents the key used to deactivate a navigation item whose dashboard is not found.
        /// </summary>
        public const string DashboardNotFoundKey = "DashboardTitleNotFound";

        private ShowNavigationItemController showNavigationItemController;

        /// <summary>
        /// Items whose model node is not an IModelDashboardNavigationItem are left unchanged.
        /// </summary>
        private void ShowNavigationItemController_NavigationItemCreated(object sender, NavigationItemCreatedEventArgs e) {
            IModelDashboardNavigationItem modelNavigationItem = e.ModelNavigationItem as IModelDashboardNavigationItem;
            if (modelNavigationItem != null) {
                e.NavigationItem.ActiveItemsBehavior = ActiveItemsBehavior.RequireActiveItems;
                Type dashboardType = DashboardsModule.FindDashboardDataType(Application);
                // The object space is only needed for the lookup and the key conversion, so it is
                // disposed when this block ends.
                using (IObjectSpace objectSpace = Application.CreateObjectSpace(dashboardType)) {
                    // Matching requires the Title property to equal the model's DashboardTitle
                    // exactly, so renaming a dashboard breaks the link.
                    object dataObject = objectSpace.FindObject(dashboardType, new BinaryOperator("Title", modelNavigationItem.DashboardTitle));
                    if (dataObject == null) {
                        // Deactivation is set under the named key, so the item stays inactive for
                        // this reason only and other active-state entries are unaffected.
                        e.NavigationItem.Active.SetItemValue(DashboardNotFoundKey, false);
                    }
                    else {
                        // The key is stored as a string so the shortcut can later open this exact
                        // record in the dashboard detail view.
                        ViewShortcut viewShortcut = new ViewShortcut(DashboardsModule.DashboardDetailViewName, objectSpace.GetKeyValueAsString(dataObject));
                        e.NavigationItem.Data = viewShortcut;
                    }
                }
            }
        }
        private void UnsubscribeFromEvents() {
            if (showNavigationItemController != null) {
                showNavigationItemController.NavigationItemCreated -= new EventHandler<NavigationItemCreatedEventArgs>(ShowNavigationItemController_NavigationItemCreated);
            }
        }
        protected override void OnFrameAssigned() {
            // Detaching the handler first keeps it from being attached twice if a frame is
            // assigned again.
            UnsubscribeFromEvents();
            base.OnFrameAssigned();
            showNavigationItemController = Frame.GetController<ShowNavigationItemController>();
            if (showNavigationItemController != null) {
                showNavigationItemController.NavigationItemCreated += new EventHandler<NavigationItemCreatedEventArgs>(ShowNavigationItemController_NavigationItemCreated);
            }
        }
    }
}
