/*
 * Adds the dashboard detail view to the model's views when the dashboard data class is in the
 * business model. The view is bound to that class, its caption is emptied and its object caption
 * shows the Title. Its generated items are removed, and the Main layout group is reduced to a
 * single layout item carrying the dashboard view item ID.
 */
using System;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Model.NodeGenerators;
using DevExpress.ExpressApp.Utils;
namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Adds an empty Detail View with a single layout group to a dashboard data class.
    /// Clears the default layout and adds an empty DashboardViewer item instead.
    /// </summary>
    public class DashboardsViewsNodesGenerator : ModelNodesGeneratorUpdater<ModelViewsNodesGenerator> {
        private readonly DashboardsModule module;
        private static IModelDetailView AddDetailView(IModelViews modelViews, IModelClass dataModelClass) {
            IModelDetailView dashboardViewerDetailView = modelViews.AddNode<IModelDetailView>(DashboardsModule.DashboardDetailViewName);
            dashboardViewerDetailView.ModelClass = dataModelClass;
            dashboardViewerDetailView.Caption = "";
            // The format reads the object's Title member, so the view caption shows the
            // dashboard's own title.
            dashboardViewerDetailView.ObjectCaptionFormat = "{0:Title}";
            return dashboardViewerDetailView;
        }
        private static void AddViewItem(IModelLayoutGroup modelMainGroup) {
            if(modelMainGroup != null) {
                // Existing layout nodes are removed first, so the layout item added next is the
                // group's only child, at index 0.
                modelMainGroup.ClearNodes();
                IModelLayoutViewItem modelLayoutViewItem = modelMainGroup.AddNode<IModelLayoutViewItem>(DashboardsModule.DashboardViewItemId);
                modelLayoutViewItem.Index = 0;
                modelLayoutViewItem.ViewItem = null;
            }
        }
        public override void UpdateNode(ModelNode node) {
            IModelViews modelViews = node as IModelViews;
            IModelClass dataModelClass = node.Application.BOModel.GetClass(module.DashboardDataType);
            if(modelViews != null && dataModelClass != null) {
                IModelDetailView dashboardViewerDetailView = AddDetailView(modelViews, dataModelClass);
                // The Main group is read before the view's items are cleared; if it is missing,
                // AddViewItem does nothing.
                IModelLayoutGroup modelMainGroup = (IModelLayoutGroup)dashboardViewerDetailView.Layout.GetNode("Main");
                dashboardViewerDetailView.Items.ClearNodes();
                AddViewItem(modelMainGroup);
            }
        }
        public DashboardsViewsNodesGenerator(DashboardsModule module) {
            this.module = module;
        }
    }
}
