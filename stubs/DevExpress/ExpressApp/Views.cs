// Stand-in for XAF's views, collection sources, view items and frames (windows and nested frames), without controls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp {
    public enum ViewType { Any, DetailView, ListView, DashboardView }
    public enum WindowType { Any, Main, Child }
    public enum Nesting { Any, Root, Nested }
    public enum TargetWindow { Default, Current, NewWindow, NewModalWindow }
    public enum NewWindowTarget { Default, Separate, MdiChild }

    /// <summary>A view: an id, its model node, an object space, the current and selected objects. CreateControls raises ControlsCreated (a window layer makes controls in CreateControlsCore).</summary>
    public abstract class View : IDisposable {
        object currentObject; string caption;
        protected View(XafApplication application, string id, IModelView model, IObjectSpace objectSpace, bool isRoot) { Application = application; Id = id; Model = model; ObjectSpace = objectSpace; IsRoot = isRoot; }
        public XafApplication Application { get; }
        public string Id { get; set; }
        public IModelView Model { get; }
        public IObjectSpace ObjectSpace { get; }
        public bool IsRoot { get; }
        public Frame Frame { get; internal set; }
        public virtual string Caption { get => caption ?? Model?.Caption ?? Utils.CaptionHelper.ConvertCompoundName(Id); set => caption = value; }
        public virtual ITypeInfo ObjectTypeInfo => null;
        public virtual object CurrentObject { get => currentObject; set { if (currentObject == value) return; currentObject = value; OnCurrentObjectChanged(); } }
        public virtual IList SelectedObjects { get => CurrentObject == null ? new object[0] : new[] { CurrentObject }; set { } }
        public object Control { get; protected set; }
        public bool IsControlCreated { get; private set; }
        public bool IsDisposed { get; private set; }
        public event EventHandler ControlsCreated, CurrentObjectChanged, SelectionChanged, Closing, Closed, Disposing;
        protected void OnCurrentObjectChanged() { CurrentObjectChanged?.Invoke(this, EventArgs.Empty); OnSelectionChanged(); }
        protected void OnSelectionChanged() => SelectionChanged?.Invoke(this, EventArgs.Empty);
        public void CreateControls() { if (IsControlCreated) return; Control = CreateControlsCore(); IsControlCreated = true; ControlsCreated?.Invoke(this, EventArgs.Empty); }
        /// <summary>The view's control, made by the window layer (ShowViewStrategy.CreateViewControls; null headless).</summary>
        protected virtual object CreateControlsCore() => Application?.ShowViewStrategy?.CreateViewControls(this);
        public virtual void Refresh() { }
        /// <summary>Closes the window that shows the view (the main window only lets it go), or just raises Closing and Closed.</summary>
        public bool Close() {
            if (Frame is Window w && w.View == this) { if (!w.IsMain) return w.Close(); RaiseClosing(); w.SetView(null); RaiseClosed(); Dispose(); return true; }
            RaiseClosing(); RaiseClosed(); return true;
        }
        internal void RaiseClosing() => Closing?.Invoke(this, EventArgs.Empty);
        internal void RaiseClosed() => Closed?.Invoke(this, EventArgs.Empty);
        public virtual void Dispose() { if (IsDisposed) return; Disposing?.Invoke(this, EventArgs.Empty); IsDisposed = true; }
        public override string ToString() => Id;
    }
    public abstract class ObjectView : View {
        readonly Type objectType;
        protected ObjectView(XafApplication application, string id, IModelObjectView model, IObjectSpace objectSpace, Type objectType, bool isRoot) : base(application, id, model, objectSpace, isRoot) {
            this.objectType = objectType ?? model?.ModelClass?.TypeInfo?.Type;
            if (objectSpace is BaseObjectSpace b) b.Reloaded += (s, e) => OnObjectSpaceReloaded();
        }
        public override ITypeInfo ObjectTypeInfo => objectType == null ? null : XafTypesInfo.Instance.FindTypeInfo(objectType);
        /// <summary>
        /// A plain bool in this stub that nothing in this file reads. In XAF, AllowEdit is a
        /// BoolList of keyed reasons, and edits are allowed only while every key is true.
        /// </summary>
        public bool AllowEdit { get; set; } = true;
        protected virtual void OnObjectSpaceReloaded() { }
    }
    public class DetailView : ObjectView {
        List<ViewItem> items;
        public DetailView(XafApplication application, string id, IModelDetailView model, IObjectSpace objectSpace, Type objectType, object obj, bool isRoot)
            : base(application, id, model, objectSpace, objectType ?? obj?.GetType(), isRoot) { base.CurrentObject = obj; }
        public static bool UseAsyncLoading { get; set; }
        public ViewEditMode ViewEditMode { get; set; } = ViewEditMode.Edit;
        public new IModelDetailView Model => (IModelDetailView)base.Model;
        /// <summary>A property editor per visible member of the object's type (ListPropertyEditor for a collection).</summary>
        public IList<ViewItem> Items => items ?? (items = ObjectTypeInfo == null ? new List<ViewItem>() : ObjectTypeInfo.Members
            .Where(m => m.IsVisible && m.FindAttribute<Persistent.Base.VisibleInDetailViewAttribute>()?.Value != false && !m.Name.EndsWith("!"))
            .Select(m => m.IsList ? new ListPropertyEditor(this, m) : new PropertyEditor(this, m)).Cast<ViewItem>().ToList());
        public ViewItem FindItem(string id) => Items.FirstOrDefault(i => i.Id == id);
        public IEnumerable<T> GetItems<T>() => Items.OfType<T>();
        /// <summary>An object of another type is not taken (the view keeps its object).</summary>
        public override object CurrentObject { get => base.CurrentObject; set { if (value != null && ObjectTypeInfo?.Type.IsInstanceOfType(value) == false) return; base.CurrentObject = value; foreach (var i in items ?? new List<ViewItem>()) i.Refresh(); } }
        protected override void OnObjectSpaceReloaded() => CurrentObject = CurrentObject == null ? null : ObjectSpace.GetObject(CurrentObject);
        public override void Refresh() { foreach (var i in Items) i.Refresh(); }
    }
    public class ListView : ObjectView {
        IList selected = new object[0];
        public ListView(XafApplication application, string id, IModelListView model, CollectionSourceBase collectionSource, bool isRoot)
            : base(application, id, model, collectionSource.ObjectSpace, collectionSource.ObjectType, isRoot) {
            CollectionSource = collectionSource;
            collectionSource.CollectionChanged += (s, e) => { var keep = selected.Cast<object>().Where(collectionSource.List.Contains).ToList(); if (keep.Count != selected.Count) SelectedObjects = keep; };
        }
        public new IModelListView Model => (IModelListView)base.Model;
        public CollectionSourceBase CollectionSource { get; }
        /// <summary>
        /// Stays null until Editor is first read, and the getter then always builds a
        /// GridListEditor. XAF picks the list editor by the model's EditorType instead.
        /// </summary>
        ListEditor editor;
        /// <summary>The list editor: a GridListEditor over the collection (its grid view answers headless; the window layer makes its control).</summary>
        public ListEditor Editor { get => editor ?? (editor = new Win.Editors.GridListEditor(this)); set => editor = value; }
        public override IList SelectedObjects { get => selected; set { selected = value ?? new object[0]; base.CurrentObject = selected.Count > 0 ? selected[0] : null; OnSelectionChanged(); } }
        /// <summary>Focuses an object of the list (any other object is not taken).</summary>
        public override object CurrentObject { get => base.CurrentObject; set { if (value == null || CollectionSource.List.Contains(value)) SelectedObjects = value == null ? new object[0] : new[] { value }; } }
        protected override void OnObjectSpaceReloaded() => CollectionSource.Reload();
        public override void Refresh() { CollectionSource.Reload(); Editor?.Refresh(); }
    }
    public class DashboardView : View {
        public DashboardView(XafApplication application, string id, IModelDashboardView model, IObjectSpace objectSpace, bool isRoot) : base(application, id, model, objectSpace, isRoot) {
            Items = (model?.Items.OfType<IModelDashboardViewItem>() ?? Enumerable.Empty<IModelDashboardViewItem>()).Select(i => new DashboardViewItem(this, i)).Cast<ViewItem>().ToList();
        }
        public IList<ViewItem> Items { get; }
        public ViewItem FindItem(string id) => Items.FirstOrDefault(i => i.Id == id);
    }

    /// <summary>Criteria by key; any change reloads the collection source.</summary>
    public class CriteriaDictionary : IEnumerable<KeyValuePair<string, CriteriaOperator>> {
        readonly Dictionary<string, CriteriaOperator> items = new Dictionary<string, CriteriaOperator>();
        internal event EventHandler Changed;
        public CriteriaOperator this[string key] { get => items.TryGetValue(key, out var c) ? c : null; set { if (value is null) items.Remove(key); else items[key] = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ContainsKey(string key) => items.ContainsKey(key);
        public bool Remove(string key) { var r = items.Remove(key); Changed?.Invoke(this, EventArgs.Empty); return r; }
        public void Clear() { items.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
        public int Count => items.Count;
        public ICollection<string> Keys => items.Keys;
        public ICollection<CriteriaOperator> Values => items.Values;
        public IEnumerator<KeyValuePair<string, CriteriaOperator>> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
    /// <summary>The objects a list view shows: List is loaded on first use and after a reload (a criteria change).</summary>
    public abstract class CollectionSourceBase {
        IList list;
        protected CollectionSourceBase(IObjectSpace objectSpace, Type objectType) { ObjectSpace = objectSpace; ObjectType = objectType; Criteria.Changed += (s, e) => Reload(); }
        public IObjectSpace ObjectSpace { get; }
        public Type ObjectType { get; }
        public ITypeInfo ObjectTypeInfo => XafTypesInfo.Instance.FindTypeInfo(ObjectType);
        public CriteriaDictionary Criteria { get; } = new CriteriaDictionary();
        public CriteriaOperator GetTotalCriteria() => CriteriaOperator.And(Criteria.Values.ToArray());
        public IList List => list ?? (list = Load());
        protected abstract IList Load();
        public virtual void Add(object obj) { if (!List.Contains(obj)) List.Add(obj); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public virtual void Remove(object obj) { List.Remove(obj); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public int GetCount() => List.Count;
        public void Reload() { list = null; CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public event EventHandler CollectionChanged;
        protected static bool Alive(object o) => !(o is PersistentBase p) || !p.IsDeleted;
    }
    /// <summary>The objects of a type in the object space that fit the criteria, and those added to it.</summary>
    public class CollectionSource : CollectionSourceBase {
        readonly List<object> added = new List<object>();
        public CollectionSource(IObjectSpace objectSpace, Type objectType) : base(objectSpace, objectType) { }
        protected override IList Load() {
            var l = ObjectSpace.GetObjects(ObjectType, GetTotalCriteria()).Cast<object>().ToList();
            l.AddRange(added.Where(o => Alive(o) && !l.Contains(o)));
            return l;
        }
        public override void Add(object obj) { if (!added.Contains(obj)) added.Add(obj); base.Add(obj); }
        public override void Remove(object obj) { added.Remove(obj); base.Remove(obj); }
    }
    /// <summary>A collection member of a master object (a nested list view): adding links the object to the master; what the code adds to or removes from the collection reloads it.</summary>
    public class PropertyCollectionSource : CollectionSourceBase {
        object master; XPBaseCollection watched;
        public PropertyCollectionSource(IObjectSpace objectSpace, Type masterObjectType, object masterObject, IMemberInfo memberInfo) : base(objectSpace, memberInfo.ListElementType) { MemberInfo = memberInfo; MasterObject = masterObject; }
        public IMemberInfo MemberInfo { get; }
        public object MasterObject {
            get => master;
            set {
                master = value;
                if (watched != null) watched.Changed -= OnChanged;
                watched = Collection as XPBaseCollection;
                if (watched != null) watched.Changed += OnChanged;
                Reload();
            }
        }
        void OnChanged(object sender, EventArgs e) => Reload();
        IList Collection => MemberInfo.GetValue(master) as IList;
        protected override IList Load() => (Collection?.Cast<object>() ?? Enumerable.Empty<object>()).Where(o => Alive(o) && CriteriaEvaluator.Fit(GetTotalCriteria(), o)).ToList();
        public override void Add(object obj) { if (Collection != null && !Collection.Contains(obj)) Collection.Add(obj); Reload(); }
        public override void Remove(object obj) { Collection?.Remove(obj); Reload(); }
    }

    public class ShowViewParameters {
        public ShowViewParameters() { }
        public ShowViewParameters(View view) { CreatedView = view; }
        public View CreatedView { get; set; }
        public TargetWindow TargetWindow { get; set; }
        public NewWindowTarget NewWindowTarget { get; set; }
        public string Context { get; set; }
        public List<Controller> Controllers { get; } = new List<Controller>();
        public bool CreateAllControllers { get; set; } = true;
    }
    public class ShowViewSource {
        public ShowViewSource(Frame sourceFrame, Actions.ActionBase sourceAction) { SourceFrame = sourceFrame; SourceAction = sourceAction; }
        public Frame SourceFrame { get; } public Actions.ActionBase SourceAction { get; }
    }

    /// <summary>A frame: a view and the controllers working on it. Setting a view deactivates the controllers, then activates those whose targets fit.</summary>
    public class Frame : IDisposable {
        public Frame(XafApplication application, string context, IEnumerable<Controller> controllers) : this(application, context, controllers, false) { }
        protected Frame(XafApplication application, string context, IEnumerable<Controller> controllers, bool isMain) {
            Application = application; Context = context; IsMainWindow = isMain;
            Controllers = controllers.ToList();
            foreach (var c in Controllers) c.SetFrame(this);
            foreach (var c in Controllers) c.UpdateActive();
        }
        public XafApplication Application { get; }
        public string Context { get; }
        internal bool IsMainWindow { get; }
        public View View { get; private set; }
        /// <summary>The form or control a window layer shows the frame in.</summary>
        public object Template { get; set; }
        public List<Controller> Controllers { get; }
        public T GetController<T>() where T : Controller => Controllers.OfType<T>().FirstOrDefault();
        public IEnumerable<Actions.ActionBase> Actions => Controllers.SelectMany(c => c.Actions);
        public event EventHandler ViewChanging, ViewChanged, Disposing;
        public bool SetView(View view, Frame sourceFrame = null) {
            if (View == view) return true;
            ViewChanging?.Invoke(this, EventArgs.Empty);
            foreach (var c in Controllers.OfType<ViewController>()) c.RaiseViewChanging(view);
            if (View != null && View.Frame == this) View.Frame = null;
            View = view;
            if (view != null) view.Frame = this;
            foreach (var c in Controllers) if (c is ViewController vc) vc.SetView(view); else c.UpdateActive();
            view?.CreateControls();
            ViewChanged?.Invoke(this, EventArgs.Empty);
            return true;
        }
        public virtual void Dispose() {
            Disposing?.Invoke(this, EventArgs.Empty);
            SetView(null);
            foreach (var c in Controllers) { c.Active["Frame disposed"] = false; c.Dispose(); }
        }
    }
    public class Window : Frame {
        public Window(XafApplication application, string context, IEnumerable<Controller> controllers, bool isMain) : base(application, context, controllers, isMain) { }
        public bool IsMain => IsMainWindow;
        public bool IsClosed { get; private set; }
        public event EventHandler<CancelEventArgs> Closing;
        public event EventHandler Closed;
        /// <summary>Closes the window: the view raises Closing and Closed, the controllers deactivate.</summary>
        public bool Close() {
            if (IsClosed) return true;
            var e = new CancelEventArgs(); Closing?.Invoke(this, e);
            if (e.Cancel) return false;
            var v = View; v?.RaiseClosing();
            Dispose(); IsClosed = true;
            v?.RaiseClosed(); v?.Dispose();
            Closed?.Invoke(this, EventArgs.Empty);
            return true;
        }
    }
    public class NestedFrame : Frame {
        public NestedFrame(XafApplication application, string context, ViewItem viewItem, IEnumerable<Controller> controllers) : base(application, context, controllers) { ViewItem = viewItem; }
        public ViewItem ViewItem { get; }
    }
}
namespace DevExpress.ExpressApp.Editors {
    public enum ViewEditMode { View, Edit }
    public interface IComplexControl { void Setup(IObjectSpace objectSpace, XafApplication application); void Refresh(); }
    /// <summary>An item of a detail or dashboard view; a window layer makes its Control.</summary>
    public abstract class ViewItem {
        protected ViewItem(View view, string id) { View = view; Id = id; }
        public View View { get; }
        public string Id { get; }
        public virtual string Caption { get; set; }
        public object Control { get; set; }
        /// <summary>Makes the item's own control (CreateControlCore) unless it has one.</summary>
        public void CreateControl() { if (Control == null) Control = CreateControlCore(); }
        protected virtual object CreateControlCore() => null;
        public virtual void Refresh() { }
        public override string ToString() => Id;
    }
    public class PropertyEditor : ViewItem {
        public PropertyEditor(View view, IMemberInfo memberInfo) : base(view, memberInfo.Name) { MemberInfo = memberInfo; Caption = memberInfo.DisplayName; }
        public IMemberInfo MemberInfo { get; }
        public string PropertyName => MemberInfo.Name;
        public object CurrentObject => View.CurrentObject;
        /// <summary>
        /// Only computed from the member and the view's edit mode here, so it cannot be set or
        /// keyed. XAF's PropertyEditor.AllowEdit is a BoolList.
        /// </summary>
        public bool AllowEdit => !MemberInfo.IsReadOnly && (View as DetailView)?.ViewEditMode != ViewEditMode.View;
        public object PropertyValue { get => MemberInfo.GetValue(CurrentObject); set => MemberInfo.SetValue(CurrentObject, value); }
    }
    /// <summary>A collection member shown as a nested list view in a nested frame (made on first use).</summary>
    public class ListPropertyEditor : PropertyEditor {
        ListView listView; NestedFrame frame;
        public ListPropertyEditor(View view, IMemberInfo memberInfo) : base(view, memberInfo) { }
        public ListView ListView => listView ?? (listView = View.Application.CreateListView(View.ObjectTypeInfo.Name + "_" + MemberInfo.Name + "_ListView",
            new PropertyCollectionSource(View.ObjectSpace, View.ObjectTypeInfo.Type, CurrentObject, MemberInfo), false));
        public NestedFrame Frame { get { if (frame == null) { frame = View.Application.CreateNestedFrame(this, TemplateContext.NestedFrame); frame.SetView(ListView); } return frame; } }
        public override void Refresh() { if (listView?.CollectionSource is PropertyCollectionSource p) p.MasterObject = CurrentObject; }
    }
    /// <summary>A dashboard item: the view its model names, shown in a nested frame (made on first use).</summary>
    public class DashboardViewItem : ViewItem {
        View innerView; NestedFrame frame;
        public DashboardViewItem(View view, IModelDashboardViewItem model) : base(view, model.Id) { Model = model; Caption = model.Caption; }
        public IModelDashboardViewItem Model { get; }
        public View InnerView => innerView ?? (innerView = Model.View == null ? null : View.Application.ProcessShortcut(new ViewShortcut(Model.View.Id, null)));
        public NestedFrame Frame { get { if (frame == null) { frame = View.Application.CreateNestedFrame(this, TemplateContext.NestedFrame); frame.SetView(InnerView); } return frame; } }
    }
    /// <summary>The control that shows a list view's objects; a window layer supplies it.</summary>
    public abstract class ListEditor {
        public ListView ListView { get; set; }
        public object Control { get; protected set; }
        public virtual void Refresh() { }
    }
}
