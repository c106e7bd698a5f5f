using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Model.NodeGenerators;
using DevExpress.ExpressApp.Utils;
namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Configures a Model so that a class that is considered to be the (Business) Dashboard Data class is displayed with the default Detail View named 'DashboardViewer_DetailView'. 
    /// </summary>
    public class DashboardsClassNodesGenerator : ModelNodesGeneratorUpdater<ModelBOModelClassNodesGenerator> {
        private readonly DashboardsModule module;

        public override void UpdateNode(ModelNode node) {
            IModelBOModel modelBOModel = node as IModelBOModel;
            // Reads modelBOModel before the null check below, so a node that is not IModelBOModel
            // throws here.
            IModelClass dataClassInfo = modelBOModel.GetClass(module.DashboardDataType);
            if(modelBOModel != null && dataClassInfo != null) {
                // Writes the DefaultDetailView helper value directly, making the dashboard viewer
                // the default detail view for the class.
                dataClassInfo.SetValue(ModelValuePersistentPathCalculator.GetHelperValueName("DefaultDetailView"), DashboardsModule.DashboardDetailViewName);
            }
        }
        public DashboardsClassNodesGenerator(DashboardsModule module) {
            this.module = module;
        }
    }
}
