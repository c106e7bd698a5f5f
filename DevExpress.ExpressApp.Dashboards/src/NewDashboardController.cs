/*
 * Intercepts the New action when it creates a dashboard data object. The handler is attached only
 * when DashboardsModule.ActivateDashboardController accepts this controller and a
 * NewObjectViewController exists in the frame. It is detached again on deactivation.
 */
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
namespace DevExpress.ExpressApp.Dashboards
{
    /// <summary>
    /// Implements functionality which allows you to create new dashboards with dashboard data objects.
    /// </summary>
    public class NewDashboardController : ViewController
    {
        private NewObjectViewController newObjectController;
        /// <summary>
        /// Any type assignable to IDashboardData is routed to ProcessObjectCreating; other types go
        /// through normal creation.
        /// </summary>
        private void NewObjectController_ObjectCreating(object sender, ObjectCreatingEventArgs e) {
            if(typeof(IDashboardData).IsAssignableFrom(e.ObjectType)) {
                ProcessObjectCreating(e);
            }
        }
        /// <summary>
        /// This method is virtual; as written here, it stops creation with a message asking for the
        /// platform-specific Dashboards module.
        /// </summary>
        protected virtual void ProcessObjectCreating(ObjectCreatingEventArgs e) { 
            throw new UserFriendlyException("The platform-specific Dashboards module is not loaded, please add it in the Application Designer.");
        }
        protected override void OnActivated()
        {
            base.OnActivated();
            if(DashboardsModule.ActivateDashboardController(this)) {
                newObjectController = Frame.GetController<NewObjectViewController>();
                if(newObjectController != null) {
                    newObjectController.ObjectCreating += new System.EventHandler<ObjectCreatingEventArgs>(NewObjectController_ObjectCreating);
                }
            }
        }
        protected override void OnDeactivated()
        {
            base.OnDeactivated();
            if(newObjectController != null) {
                newObjectController.ObjectCreating -= new System.EventHandler<ObjectCreatingEventArgs>(NewObjectController_ObjectCreating);
                // Nulling the reference keeps a repeated deactivation from detaching the handler
                // again.
                newObjectController = null;
            }
        }
    }
}
