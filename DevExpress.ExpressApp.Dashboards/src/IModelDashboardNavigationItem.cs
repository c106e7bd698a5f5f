/*
 * Model node for a navigation item that opens a dashboard. DashboardTitle can be edited under
 * Data, while ObjectKey and View are hidden from property grids.
 */
using System.ComponentModel;
using System.Drawing.Design;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Model;
using DevExpress.Persistent.Base;
namespace DevExpress.ExpressApp.Dashboards {
	public interface IModelDashboardNavigationItem : IModelNavigationItem {
		[Category("Data")]
		[Description("Specifies the title of dashboard associated with the current navigation item.")]
		string DashboardTitle { get; set; }
		[Browsable(false)]
		string ObjectKey { get; set; }
		[Browsable(false)]
		IModelView View { get; set; }
	}
}
