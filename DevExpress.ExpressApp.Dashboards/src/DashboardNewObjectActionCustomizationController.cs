/*
 * While a view of dashboard data objects is active, switches the frame's New action to the
 * ExcludeBaseTypes item list mode. When the view deactivates, it restores the previous mode. The
 * stored controller reference also tells deactivation whether there is anything to restore.
 */
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
namespace DevExpress.ExpressApp.Dashboards
{
    /// <summary>
    /// Implements functionality which customizes the New action to create new objects for Dashboards.
    /// </summary>
    public class DashboardNewObjectActionCustomizationController : ObjectViewController<ObjectView, IDashboardData>
    {
        private NewObjectViewController newObjectViewController;
        private NewObjectActionItemListMode itemListModePreviousState;
        protected override void OnActivated()
        {
            base.OnActivated();
            NewObjectViewController controller = Frame.GetController<NewObjectViewController>();
            if (controller != null)
            {
                newObjectViewController = controller;
                // The current mode is saved before it is overwritten, so OnDeactivated puts back
                // whatever was set before rather than a fixed default.
                itemListModePreviousState = controller.NewObjectActionItemListMode;
                controller.NewObjectActionItemListMode = NewObjectActionItemListMode.ExcludeBaseTypes;
            }
        }
        protected override void OnDeactivated()
        {
            base.OnDeactivated();
            if (newObjectViewController != null)
            {
                newObjectViewController.NewObjectActionItemListMode = itemListModePreviousState;
                // Clearing the reference keeps a second deactivation from restoring the mode
                // again.
                newObjectViewController = null;
            }
        }
    }
}
