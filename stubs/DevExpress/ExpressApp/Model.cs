// Stand-in for XAF's application model: generated class, view and navigation nodes, node generator updaters and the modules' .xafml differences.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Model.NodeGenerators;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Model {
    public static class ModelXmlReader { public static bool UseXmlReader { get; set; } }
    public interface IModelNode {
        string Id { get; } IModelNode Parent { get; } IModelApplication Application { get; } int? Index { get; set; } int NodeCount { get; }
        T GetValue<T>(string name); void SetValue<T>(string name, T value);
        T AddNode<T>(string id) where T : IModelNode; IModelNode GetNode(string id); IModelNode GetNode(int index); void ClearNodes(); void Remove();
    }
    public interface IModelApplication : IModelNode { string Title { get; set; } IModelBOModel BOModel { get; } IModelViews Views { get; } IModelRootNavigationItems NavigationItems { get; } }
    public interface IModelBOModel : IModelNode, IEnumerable<IModelClass> { IModelClass GetClass(Type type); IModelClass this[string id] { get; } }
    public interface IModelClass : IModelNode {
        string Name { get; } string Caption { get; set; } string ImageName { get; set; } ITypeInfo TypeInfo { get; } string DefaultProperty { get; set; }
        IModelListView DefaultListView { get; set; } IModelDetailView DefaultDetailView { get; set; } IModelListView DefaultLookupListView { get; set; }
    }
    public interface IModelClassDashboardsVisibility { bool IsVisibleInDashboards { get; set; } }
    public interface IModelViews : IModelNode, IEnumerable<IModelView> { IModelView this[string id] { get; } }
    public interface IModelView : IModelNode { string Caption { get; set; } string ImageName { get; set; } }
    public interface IModelObjectView : IModelView { IModelClass ModelClass { get; set; } bool AllowEdit { get; set; } }
    public interface IModelListView : IModelObjectView { string Criteria { get; set; } IModelDetailView DetailView { get; set; } }
    public interface IModelDetailView : IModelObjectView { string ObjectCaptionFormat { get; set; } IModelViewLayout Layout { get; } IModelViewItems Items { get; } }
    public interface IModelDashboardView : IModelView { IModelViewItems Items { get; } }
    public interface IModelViewItems : IModelNode, IEnumerable<IModelViewItem> { }
    public interface IModelViewItem : IModelNode { string Caption { get; set; } }
    public interface IModelDashboardViewItem : IModelViewItem { IModelView View { get; set; } }
    public interface IModelViewLayout : IModelNode { }
    public interface IModelLayoutGroup : IModelNode { }
    public interface IModelLayoutViewItem : IModelNode { IModelViewItem ViewItem { get; set; } }
    public interface IModelRootNavigationItems : IModelNode { IModelNavigationItems Items { get; } string StartupNavigationItem { get; set; } }
    public interface IModelNavigationItems : IModelNode, IEnumerable<IModelNavigationItem> { IModelNavigationItem this[string id] { get; } }
    public interface IModelNavigationItem : IModelNode {
        string Caption { get; set; } string ImageName { get; set; } bool Visible { get; set; } IModelNavigationItems Items { get; } string Path { get; }
    }
}
namespace DevExpress.ExpressApp.Model.Core {
    /// <summary>One model node of any kind: an id, values by name, child nodes; it answers every model interface.</summary>
    public class ModelNode : IModelApplication, IModelBOModel, IModelClass, IModelClassDashboardsVisibility, IModelViews, IModelListView, IModelDetailView, IModelDashboardView,
        IModelViewItems, IModelDashboardViewItem, IModelViewLayout, IModelLayoutGroup, IModelLayoutViewItem, IModelRootNavigationItems, IModelNavigationItems, IModelNavigationItem {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        readonly List<ModelNode> nodes = new List<ModelNode>();
        public ModelNode(string kind, string id, ModelNode parent = null) { Kind = kind; Id = id; Parent = parent; parent?.nodes.Add(this); }
        /// <summary>Makers of the nodes of a module's own kind (an .xafml element name, e.g. "DashboardNavigationItem"), given the id and the parent.</summary>
        public static Dictionary<string, Func<string, ModelNode, ModelNode>> NodeKinds { get; } = new Dictionary<string, Func<string, ModelNode, ModelNode>>();
        /// <summary>The element name in the .xafml ("Class", "ListView", "Item" ...).</summary>
        public string Kind { get; set; }
        public string Id { get; set; }
        public ModelNode Parent { get; private set; }
        IModelNode IModelNode.Parent => Parent;
        public IModelApplication Application => Parent == null ? this : Parent.Application;
        ModelNode App => (ModelNode)Application;
        public IReadOnlyList<ModelNode> Nodes => nodes;
        public int NodeCount => nodes.Count;
        public int? Index { get => GetValue<int?>("Index"); set => SetValue("Index", value); }
        public T GetValue<T>(string name) {
            if (!values.TryGetValue(name, out var v) || v == null) return default(T);
            if (v is T t) return t;
            var u = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            return (T)(u == typeof(bool) ? bool.Parse(v.ToString()) : u.IsEnum ? Enum.Parse(u, v.ToString()) : Convert.ChangeType(v, u, System.Globalization.CultureInfo.InvariantCulture));
        }
        public void SetValue<T>(string name, T value) => values[name] = value;
        public bool HasValue(string name) => values.ContainsKey(name);
        public T AddNode<T>(string id) where T : IModelNode => (T)(IModelNode)(GetNode(id) ?? new ModelNode(KindOf(typeof(T)), id, this));
        static string KindOf(Type t) => t == typeof(IModelListView) ? "ListView" : t == typeof(IModelDetailView) ? "DetailView" : t == typeof(IModelDashboardView) ? "DashboardView"
            : t == typeof(IModelClass) ? "Class" : t == typeof(IModelLayoutGroup) ? "LayoutGroup" : t == typeof(IModelLayoutViewItem) ? "LayoutItem" : t == typeof(IModelNavigationItem) ? "Item" : t.Name.Replace("IModel", "");
        public ModelNode Child(string id, string kind = null) => nodes.FirstOrDefault(n => n.Id == id) ?? new ModelNode(kind ?? id, id, this);
        public IModelNode GetNode(string id) => nodes.FirstOrDefault(n => n.Id == id);
        public IModelNode GetNode(int index) => nodes[index];
        public void ClearNodes() { foreach (var n in nodes) n.Parent = null; nodes.Clear(); }
        public void Remove() { Parent?.nodes.Remove(this); Parent = null; }
        /// <summary>"Application/NavigationItems/Items/Sales/Items/NewInvoice".</summary>
        public string Path => Parent == null ? Id : Parent.Path + "/" + Id;
        string Str(string name) => GetValue<object>(name)?.ToString();
        ModelNode ViewById(string id) => id == null ? null : (ModelNode)App.Child("Views").GetNode(id);
        public override string ToString() => Kind + " " + Id;
        // application
        public string Title { get => Str("Title"); set => SetValue("Title", value); }
        public IModelBOModel BOModel => Child("BOModel");
        public IModelViews Views => Child("Views");
        public IModelRootNavigationItems NavigationItems => Child("NavigationItems");
        public string StartupNavigationItem { get => Str("StartupNavigationItem"); set => SetValue("StartupNavigationItem", value); }
        // BO model and classes
        public IModelClass GetClass(Type type) => type == null ? null : (IModelClass)GetNode(type.FullName);
        IModelClass IModelBOModel.this[string id] => (IModelClass)GetNode(id);
        IEnumerator<IModelClass> IEnumerable<IModelClass>.GetEnumerator() => nodes.Cast<IModelClass>().GetEnumerator();
        public string Name => TypeInfo?.Name ?? Id;
        public ITypeInfo TypeInfo => Kind == "Class" ? XafTypesInfo.Instance.FindTypeInfo(Id) : null;
        public string Caption {
            get => Str("Caption") ?? (Kind == "Class" ? CaptionHelper.GetClassCaption(TypeInfo?.Type) : Kind == "Item" ? ((IModelView)ViewById(Str("ViewId")))?.Caption ?? CaptionHelper.ConvertCompoundName(Id)
                : ModelClass?.Caption ?? CaptionHelper.ConvertCompoundName(Id));
            set => SetValue("Caption", value);
        }
        /// <summary>The member that shows an object of the class (in lookups and the full-text search of its references).</summary>
        public string DefaultProperty { get => Str("DefaultProperty") ?? TypeInfo?.DefaultMember?.Name; set => SetValue("DefaultProperty", value); }
        public string ImageName { get => Str("ImageName") ?? (Kind == "Class" ? TypeInfo?.FindAttribute<ImageNameAttribute>()?.ImageName : null); set => SetValue("ImageName", value); }
        public IModelListView DefaultListView { get => ViewById(Str("DefaultListView") ?? Name + "_ListView"); set => SetValue("DefaultListView", value?.Id); }
        public IModelDetailView DefaultDetailView { get => ViewById(Str("DefaultDetailView") ?? Name + "_DetailView"); set => SetValue("DefaultDetailView", value?.Id); }
        public IModelListView DefaultLookupListView { get => ViewById(Str("DefaultLookupListView") ?? Name + "_LookupListView"); set => SetValue("DefaultLookupListView", value?.Id); }
        public bool IsVisibleInDashboards {
            get => HasValue("IsVisibleInDashboards") ? GetValue<bool>("IsVisibleInDashboards") : TypeInfo?.FindAttribute<VisibleInDashboardsAttribute>()?.IsVisible
                ?? (TypeInfo?.IsAttributeDefined<DefaultClassOptionsAttribute>(true) == true || TypeInfo?.IsAttributeDefined<DomainComponentAttribute>(true) == true);
            set => SetValue("IsVisibleInDashboards", value);
        }
        // views
        IModelView IModelViews.this[string id] => (IModelView)GetNode(id);
        IEnumerator<IModelView> IEnumerable<IModelView>.GetEnumerator() => nodes.Cast<IModelView>().GetEnumerator();
        public IModelClass ModelClass { get => Str("ClassName") is string n ? (IModelClass)App.Child("BOModel").GetNode(n) : null; set => SetValue("ClassName", value?.Id); }
        public bool AllowEdit { get => !HasValue("AllowEdit") || GetValue<bool>("AllowEdit"); set => SetValue("AllowEdit", value); }
        public string Criteria { get => Str("Criteria"); set => SetValue("Criteria", value); }
        public IModelDetailView DetailView { get => ViewById(Str("DetailViewID")) ?? ModelClass?.DefaultDetailView; set => SetValue("DetailViewID", value?.Id); }
        public string ObjectCaptionFormat { get => Str("ObjectCaptionFormat"); set => SetValue("ObjectCaptionFormat", value); }
        public IModelViewLayout Layout => (IModelViewLayout)GetNode("Layout") ?? LayoutWithMain();
        ModelNode LayoutWithMain() { var l = Child("Layout"); l.Child("Main", "LayoutGroup"); return l; }
        public IModelViewItems Items => Child("Items");
        IEnumerator<IModelViewItem> IEnumerable<IModelViewItem>.GetEnumerator() => nodes.Cast<IModelViewItem>().GetEnumerator();
        IModelView IModelDashboardViewItem.View { get => ViewById(Str("ViewId")); set => SetValue("ViewId", value?.Id); }
        public IModelViewItem ViewItem { get => (IModelViewItem)Parent?.Parent?.Parent?.Child("Items").GetNode(Str("ViewItem") ?? ""); set => SetValue("ViewItem", value?.Id); }
        // navigation
        IModelNavigationItems IModelRootNavigationItems.Items => Child("Items");
        IModelNavigationItem IModelNavigationItems.this[string id] => (IModelNavigationItem)GetNode(id);
        IEnumerator<IModelNavigationItem> IEnumerable<IModelNavigationItem>.GetEnumerator() => nodes.Cast<IModelNavigationItem>().GetEnumerator();
        IModelNavigationItems IModelNavigationItem.Items => Child("Items");
        public bool Visible { get => !HasValue("Visible") || GetValue<bool>("Visible"); set => SetValue("Visible", value); }
        /// <summary>The view of a navigation item.</summary>
        public IModelView View { get => ViewById(Str("ViewId")); set => SetValue("ViewId", value?.Id); }
        public string ObjectKey { get => Str("ObjectKey"); set => SetValue("ObjectKey", value); }
        IEnumerator IEnumerable.GetEnumerator() => nodes.GetEnumerator();

        /// <summary>Merges an .xafml difference: elements are matched by Id (a class by its Name; by element name when they have none), attributes become values.</summary>
        public void Merge(XElement element) {
            foreach (var a in element.Attributes().Where(a => a.Name != "Id")) values[a.Name.LocalName] = a.Value;
            foreach (var e in element.Elements()) {
                var id = (string)e.Attribute("Id") ?? (e.Name == "Class" ? (string)e.Attribute("Name") : null) ?? e.Name.LocalName;
                var child = (ModelNode)GetNode(id) ?? (NodeKinds.TryGetValue(e.Name.LocalName, out var make) ? make(id, this) : new ModelNode(e.Name.LocalName, id, this));
                if ((string)e.Attribute("Removed") == "True") child.Remove(); else child.Merge(e);
            }
        }
    }
    public interface IModelNodesGeneratorUpdater { Type GeneratorType { get; } void UpdateNode(ModelNode node); }
    public class ModelNodesGeneratorUpdaters : List<IModelNodesGeneratorUpdater> { }
    /// <summary>Interface extensions are answered by ModelNode itself; the list only records them.</summary>
    public class ModelInterfaceExtenders : List<(Type, Type)> { public void Add<TTarget, TExtension>() => Add((typeof(TTarget), typeof(TExtension))); }
    public static class ModelValuePersistentPathCalculator { public static string GetHelperValueName(string name) => name; }
    public static class ModelMemberReadOnlyCalculator { public static bool AllowPersistentCustomProperties { get; set; } }

    /// <summary>Builds an application's model: default views and navigation for the exported classes, generator updaters, then the .xafml differences.</summary>
    public static class ApplicationModelBuilder {
        public static ModelNode Build(XafApplication app, IEnumerable<Type> exportedTypes, ModelNodesGeneratorUpdaters updaters) {
            var root = new ModelNode("Application", "Application") { Title = app.ApplicationName };
            var bo = root.Child("BOModel"); var views = root.Child("Views"); var nav = root.Child("NavigationItems").Child("Items");
            foreach (var type in exportedTypes.Where(t => !t.IsGenericTypeDefinition).OrderBy(t => t.FullName)) {
                var ti = XafTypesInfo.Instance.FindTypeInfo(type);
                var cls = new ModelNode("Class", type.FullName, bo);
                // Each view is created with only its class set: unlike XAF, which fills a detail
                // view with an item for each visible member and a list view with a column for
                // each, these views get no members, so their Items and Layout hold only what the
                // updaters or the .xafml differences add.
                foreach (var (suffix, kind) in new[] { ("_ListView", "ListView"), ("_DetailView", "DetailView"), ("_LookupListView", "ListView") })
                    if (views.GetNode(type.Name + suffix) == null) new ModelNode(kind, type.Name + suffix, views).ModelClass = cls;
                foreach (var m in ti.Members.Where(m => m.IsList && m.IsVisible))
                    if (views.GetNode(type.Name + "_" + m.Name + "_ListView") == null) new ModelNode("ListView", type.Name + "_" + m.Name + "_ListView", views).SetValue("ClassName", m.ListElementType.FullName);
                var navAttr = ti.FindAttribute<NavigationItemAttribute>();
                if (navAttr?.IsNavigationItem == true || navAttr == null && ti.IsAttributeDefined<DefaultClassOptionsAttribute>(true)) {
                    var item = nav.Child(navAttr?.GroupName ?? "Default", "Item").Child("Items").Child(type.Name + "_ListView", "Item");
                    item.SetValue("ViewId", type.Name + "_ListView");
                }
            }
            foreach (var (node, generator) in new (ModelNode, Type)[] { (bo, typeof(ModelBOModelClassNodesGenerator)), (views, typeof(ModelViewsNodesGenerator)), (root.Child("NavigationItems"), typeof(NavigationItemNodeGenerator)) })
                foreach (var u in updaters.Where(u => u.GeneratorType == generator)) u.UpdateNode(node);
            foreach (var module in app.Modules)
                foreach (var name in module.GetType().Assembly.GetManifestResourceNames().Where(n => n.EndsWith("Model.DesignedDiffs.xafml")))
                    using (var s = module.GetType().Assembly.GetManifestResourceStream(name)) root.Merge(XDocument.Load(s).Root);
            var file = System.IO.Path.Combine(PathHelper.GetApplicationFolder(), "Model.xafml");
            if (File.Exists(file)) root.Merge(XDocument.Load(file).Root);
            foreach (var n in views.Nodes.Where(n => !n.HasValue("ClassName") && n.Kind != "DashboardView").ToList())
                n.SetValue("ClassName", bo.Nodes.FirstOrDefault(c => n.Id.StartsWith(c.Name + "_"))?.Id);
            return root;
        }
    }
}
namespace DevExpress.ExpressApp.Model.NodeGenerators {
    public abstract class ModelNodesGeneratorUpdater<T> : IModelNodesGeneratorUpdater {
        public Type GeneratorType => typeof(T);
        public abstract void UpdateNode(ModelNode node);
    }
    /// <summary>
    /// Empty here, unlike XAF's generator, which makes the class nodes. Only the type is used:
    /// Build runs the updaters whose GeneratorType is this class on the BOModel node, after the
    /// class nodes already exist.
    /// </summary>
    public class ModelBOModelClassNodesGenerator { }
    /// <summary>
    /// Empty here, unlike XAF's generator, which makes the views. Build only uses the type to pick
    /// the updaters for the Views node, and runs them after the default views are in place.
    /// </summary>
    public class ModelViewsNodesGenerator { }
}
namespace DevExpress.ExpressApp.SystemModule {
    /// <summary>
    /// Empty here, unlike XAF's generator, which makes the navigation items. Build only uses the
    /// type to pick the updaters for the NavigationItems node, and runs them after the items for
    /// the exported classes have been added.
    /// </summary>
    public class NavigationItemNodeGenerator { }
}
namespace DevExpress.ExpressApp.Model.DomainLogics { class NamespaceToken { } }
