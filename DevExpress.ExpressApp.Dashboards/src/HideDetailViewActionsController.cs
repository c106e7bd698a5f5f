/*
 * Turns off the New, modification and Delete controllers while a dashboard data object is shown in
 * the dashboard detail view. On activation it looks up the three controllers in the frame and
 * deactivates them under its own key. On deactivation it reactivates them under the same key
 * before the base deactivation runs.
 */
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
namespace DevExpress.ExpressApp.Dashboards
{
    /// <summary>
    /// Implements functionality that hides the New, modification and Delete actions if a Dashboards object is displayed in the Detail View.
    /// </summary>
    public class HideDetailViewActionsController : ObjectViewController<DetailView, IDashboardData>
    {
        /// <summary>
        /// Represents the key used to deactivate the corresponding controllers in a Dashboard's Detail View.
        /// </summary>
        public const string EnabledInDashboardsDetailView = "EnabledInDashboardsDetailView";
        
        private NewObjectViewController newObjectViewController;
        private ModificationsController modificationsController;
        private DeleteObjectsViewController deleteObjectsViewController;
        /// <summary>
        /// Each controller is changed only under the EnabledInDashboardsDetailView key, so any
        /// other reason that keeps a controller inactive still applies after visible is set to
        /// true. Controllers not found in the frame are skipped.
        /// </summary>
        private void SetActionsVisibility(bool visible)
        {
            if (newObjectViewController != null)
            {
                newObjectViewController.Active[EnabledInDashboardsDetailView] = visible;
            }
            if (modificationsController != null)
            {
                modificationsController.Active[EnabledInDashboardsDetailView] = visible;
            }
            if (deleteObjectsViewController != null)
            {
                deleteObjectsViewController.Active[EnabledInDashboardsDetailView] = visible;
            }
        }
        protected override void OnActivated()
        {
            base.OnActivated();
            newObjectViewController = Frame.GetController<NewObjectViewController>();
            modificationsController = Frame.GetController<ModificationsController>();
            deleteObjectsViewController = Frame.GetController<DeleteObjectsViewController>();
            SetActionsVisibility(false);
        }
        protected override void OnDeactivated()
        {
            SetActionsVisibility(true);
            base.OnDeactivated();
        }
        public HideDetailViewActionsController()
        {
            // TargetViewId limits activation to the dashboard detail view, so other views of the
            // same class keep their actions.
            TargetViewId = DashboardsModule.DashboardDetailViewName;
        }
    }
}
