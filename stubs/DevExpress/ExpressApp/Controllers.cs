// Stand-in for XAF's controllers and actions: activation by the frame's view and window, action state by targets, selection and criteria, and execution.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Templates;
using DevExpress.ExpressApp.Utils;

namespace DevExpress.ExpressApp.Utils {
    /// <summary>Named flags whose result is true when all are true (Active["reason"] = False switches a controller or action off).</summary>
    public class BoolList : IEnumerable<string> {
        readonly Dictionary<string, bool> items = new Dictionary<string, bool>();
        public BoolList() { }
        /// <summary>
        /// The defaultValue argument is ignored in this stub, so a list with no entries always
        /// gives true; XAF's BoolList returns the given default value while it holds no entries.
        /// </summary>
        public BoolList(bool defaultValue) { }
        public bool this[string key] { get => !items.TryGetValue(key, out var v) || v; set => SetItemValue(key, value); }
        public void SetItemValue(string key, bool value) { if (items.TryGetValue(key, out var old) && old == value) return; items[key] = value; Changed?.Invoke(this, EventArgs.Empty); }
        public bool RemoveItem(string key) { var r = items.Remove(key); if (r) Changed?.Invoke(this, EventArgs.Empty); return r; }
        public bool Contains(string key) => items.ContainsKey(key);
        public int Count => items.Count;
        public bool ResultValue => items.Values.All(v => v);
        public event EventHandler Changed;
        public static implicit operator bool(BoolList list) => list.ResultValue;
        public IEnumerator<string> GetEnumerator() => items.Keys.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public override string ToString() => ResultValue + (items.Any(i => !i.Value) ? " (off: " + string.Join(", ", items.Where(i => !i.Value).Select(i => i.Key)) + ")" : "");
    }
}
namespace DevExpress.ExpressApp.Templates { public enum ActionItemPaintStyle { Default, Caption, Image, CaptionAndImage } }
namespace DevExpress.ExpressApp {
    /// <summary>A controller: active while Active holds and its targets fit the frame; OnActivated/OnDeactivated follow.</summary>
    public class Controller : Component {
        bool activated;
        public Controller() { Active.Changed += (s, e) => UpdateActive(); Actions = new ActionList(this); }
        public string Name => GetType().FullName;
        public BoolList Active { get; } = new BoolList(true);
        public ActionList Actions { get; }
        public Frame Frame { get; private set; }
        public XafApplication Application { get; set; }
        public bool IsActivated => activated;
        public event EventHandler Activated, Deactivated, FrameAssigned;
        internal void SetFrame(Frame frame) { Frame = frame; Application = frame.Application; OnFrameAssigned(); FrameAssigned?.Invoke(this, EventArgs.Empty); }
        protected virtual void OnFrameAssigned() { }
        protected virtual void OnActivated() { }
        protected virtual void OnDeactivated() { }
        internal virtual bool TargetsFit() => true;
        internal void UpdateActive() {
            var now = Active.ResultValue && Frame != null && TargetsFit();
            if (now != activated) {
                activated = now;
                if (now) { OnActivated(); Activated?.Invoke(this, EventArgs.Empty); } else { OnDeactivated(); Deactivated?.Invoke(this, EventArgs.Empty); }
            }
            foreach (var a in Actions) a.UpdateState();
        }
        internal void Deactivate() { if (!activated) return; activated = false; OnDeactivated(); Deactivated?.Invoke(this, EventArgs.Empty); }
        protected override void Dispose(bool disposing) { if (disposing) Deactivate(); base.Dispose(disposing); }
        /// <summary>Whether a view fits the targets (type of view, view type, object type, ";"-separated view ids, nesting).</summary>
        internal static bool Fit(View v, ViewType viewType, Type typeOfView, Type objectType, string viewIds, Nesting nesting) =>
            v != null && (typeOfView == null || typeOfView.IsInstanceOfType(v))
            && (viewType == ViewType.Any || viewType == ViewType.DetailView && v is DetailView || viewType == ViewType.ListView && v is ListView || viewType == ViewType.DashboardView && v is DashboardView)
            && (objectType == null || v.ObjectTypeInfo != null && objectType.IsAssignableFrom(v.ObjectTypeInfo.Type))
            && (string.IsNullOrEmpty(viewIds) || viewIds.Split(';').Select(s => s.Trim()).Contains(v.Id))
            && (nesting == Nesting.Any || nesting == Nesting.Root == v.IsRoot);
    }
    public class ViewController : Controller {
        public View View { get; private set; }
        public IObjectSpace ObjectSpace => View?.ObjectSpace;
        public ViewType TargetViewType { get; set; }
        public Type TargetObjectType { get; set; }
        public string TargetViewId { get; set; }
        public Nesting TargetViewNesting { get; set; }
        public Type TypeOfView { get; set; }
        public event EventHandler ViewControlsCreated;
        public event EventHandler<ViewChangingEventArgs> ViewChanging;
        internal override bool TargetsFit() => Fit(View, TargetViewType, TypeOfView, TargetObjectType, TargetViewId, TargetViewNesting);
        internal void RaiseViewChanging(View view) { OnViewChanging(view); ViewChanging?.Invoke(this, new ViewChangingEventArgs(view)); }
        internal void SetView(View view) {
            Deactivate();
            if (View != null) { View.ControlsCreated -= OnControlsCreated; View.SelectionChanged -= OnSelection; View.CurrentObjectChanged -= Watch; if (View.ObjectSpace != null) View.ObjectSpace.Committed -= OnSelection; }
            View = view;
            // The selection, a change of the current object and each commit update the actions' state (their TargetObjectsCriteria), as XAF's ActionsCriteriaViewController does.
            if (view != null) { view.ControlsCreated += OnControlsCreated; view.SelectionChanged += OnSelection; view.CurrentObjectChanged += Watch; if (view.ObjectSpace != null) view.ObjectSpace.Committed += OnSelection; }
            Watch(null, null);
            UpdateActive();
        }
        INotifyPropertyChanged watched;
        void Watch(object sender, EventArgs e) {
            if (watched != null) watched.PropertyChanged -= OnSelection;
            watched = View?.CurrentObject as INotifyPropertyChanged;
            if (watched != null) watched.PropertyChanged += OnSelection;
        }
        void OnControlsCreated(object sender, EventArgs e) { if (IsActivated) { OnViewControlsCreated(); ViewControlsCreated?.Invoke(this, EventArgs.Empty); } }
        void OnSelection(object sender, EventArgs e) { foreach (var a in Actions) a.UpdateState(); }
        protected virtual void OnViewChanging(View view) { }
        protected virtual void OnViewControlsCreated() { }
    }
    public class ViewChangingEventArgs : EventArgs { public ViewChangingEventArgs(View view) { View = view; } public View View { get; } }
    public class ViewController<TView> : ViewController where TView : View {
        public ViewController() { TypeOfView = typeof(TView); }
        public new TView View => (TView)base.View;
    }
    public class ObjectViewController<TView, TObject> : ViewController where TView : ObjectView {
        public ObjectViewController() { TypeOfView = typeof(TView); TargetObjectType = typeof(TObject); }
        public new TView View => (TView)base.View;
        public TObject ViewCurrentObject => View?.CurrentObject is TObject t ? t : default(TObject);
    }
    public class WindowController : Controller {
        public WindowType TargetWindowType { get; set; }
        public Window Window => Frame as Window;
        internal override bool TargetsFit() => Frame is Window w && (TargetWindowType == WindowType.Any || TargetWindowType == WindowType.Main == w.IsMain);
    }
}
namespace DevExpress.ExpressApp.Actions {
    public enum SelectionDependencyType { Independent, RequireSingleObject, RequireMultipleObjects }
    public enum ActionMeaning { Unknown, Accept, Cancel }
    public enum SingleChoiceActionItemType { ItemIsMode, ItemIsOperation }
    public enum ActiveItemsBehavior { Independent, RequireActiveItems }
    public enum TargetObjectsCriteriaMode { TrueAtLeastForOne, TrueForAll }
    public class ActionList : Collection<ActionBase> {
        readonly Controller owner;
        public ActionList(Controller owner) { this.owner = owner; }
        protected override void InsertItem(int index, ActionBase item) { item.Controller = owner; base.InsertItem(index, item); }
        public ActionBase this[string id] => this.FirstOrDefault(a => a.Id == id);
    }
    public class ActionBaseEventArgs : EventArgs {
        public ActionBaseEventArgs(ActionBase action) { Action = action; }
        public ActionBase Action { get; }
        public ShowViewParameters ShowViewParameters { get; } = new ShowViewParameters();
    }
    public class SimpleActionExecuteEventArgs : ActionBaseEventArgs {
        public SimpleActionExecuteEventArgs(ActionBase action, IList selectedObjects, object currentObject) : base(action) { SelectedObjects = selectedObjects; CurrentObject = currentObject; }
        public IList SelectedObjects { get; }
        public object CurrentObject { get; }
    }
    public class SingleChoiceActionExecuteEventArgs : SimpleActionExecuteEventArgs {
        public SingleChoiceActionExecuteEventArgs(ActionBase action, IList selectedObjects, object currentObject, ChoiceActionItem item) : base(action, selectedObjects, currentObject) { SelectedChoiceActionItem = item; }
        public ChoiceActionItem SelectedChoiceActionItem { get; }
    }
    public class ParametrizedActionExecuteEventArgs : SimpleActionExecuteEventArgs {
        public ParametrizedActionExecuteEventArgs(ActionBase action, IList selectedObjects, object currentObject, object value) : base(action, selectedObjects, currentObject) { ParameterCurrentValue = value; }
        public object ParameterCurrentValue { get; }
    }
    public class PopupWindowShowActionExecuteEventArgs : SimpleActionExecuteEventArgs {
        public PopupWindowShowActionExecuteEventArgs(ActionBase action, IList selectedObjects, object currentObject, Window popupWindow) : base(action, selectedObjects, currentObject) { PopupWindow = popupWindow; }
        public Window PopupWindow { get; }
        public View PopupWindowView => PopupWindow.View;
        public object PopupWindowViewCurrentObject => PopupWindowView?.CurrentObject;
        public IList PopupWindowViewSelectedObjects => PopupWindowView?.SelectedObjects ?? new object[0];
    }
    public class CustomizePopupWindowParamsEventArgs : EventArgs {
        public CustomizePopupWindowParamsEventArgs(PopupWindowShowAction action) { Action = action; }
        public PopupWindowShowAction Action { get; }
        public XafApplication Application => Action.Application;
        public View View { get; set; }
        public DialogController DialogController { get; set; } = new DialogController();
        public bool IsSizeable { get; set; } = true;
        public System.Drawing.Size Size { get; set; }
        public string Context { get; set; } = TemplateContext.PopupWindow;
    }

    /// <summary>
    /// An action. Active holds while its controller is active and the frame's view fits its targets; Enabled by
    /// SelectionDependencyType and TargetObjectsCriteria (every selected object must fit). Execution runs only when
    /// both hold and ShowViewStrategy.AskConfirmation accepts ConfirmationMessage; a view set in the handler's
    /// ShowViewParameters is shown afterwards.
    /// </summary>
    public abstract class ActionBase : Component {
        string caption;
        protected ActionBase() { }
        protected ActionBase(IContainer container) { container?.Add(this); }
        protected ActionBase(Controller owner, string id, string category) { Id = id; Category = category; owner?.Actions.Add(this); }
        public string Id { get; set; }
        public string Caption { get => caption ?? CaptionHelper.ConvertCompoundName(Id); set => caption = value; }
        public string Category { get; set; }
        public string ImageName { get; set; }
        public string ToolTip { get; set; }
        public string Shortcut { get; set; }
        public string ConfirmationMessage { get; set; }
        public ActionMeaning ActionMeaning { get; set; }
        public ActionItemPaintStyle PaintStyle { get; set; }
        public bool QuickAccess { get; set; }
        public SelectionDependencyType SelectionDependencyType { get; set; }
        public string TargetObjectsCriteria { get; set; }
        public TargetObjectsCriteriaMode TargetObjectsCriteriaMode { get; set; } = TargetObjectsCriteriaMode.TrueForAll;
        public ViewType TargetViewType { get; set; }
        public Type TypeOfView { get; set; }
        public Type TargetObjectType { get; set; }
        public string TargetViewId { get; set; }
        public Nesting TargetViewNesting { get; set; }
        public BoolList Active { get; } = new BoolList(true);
        public BoolList Enabled { get; } = new BoolList(true);
        public Controller Controller { get; internal set; }
        public XafApplication Application => Controller?.Application;
        public View View => Controller?.Frame?.View;
        public IList SelectedObjects => View?.SelectedObjects ?? new object[0];
        public event EventHandler<CancelEventArgs> Executing;
        public event EventHandler<ActionBaseEventArgs> Executed, ExecuteCompleted;
        public event EventHandler Changed;
        /// <summary>Recomputes Active and Enabled from the controller, the frame's view and the selection.</summary>
        public void UpdateState() {
            Active["Controller active"] = Controller?.IsActivated == true;
            var targeted = TargetViewType != ViewType.Any || TypeOfView != null || TargetObjectType != null || !string.IsNullOrEmpty(TargetViewId) || TargetViewNesting != Nesting.Any;
            Active["View fits"] = !targeted || ExpressApp.Controller.Fit(View, TargetViewType, TypeOfView, TargetObjectType, TargetViewId, TargetViewNesting);
            var selected = SelectedObjects;
            Enabled["Selection"] = SelectionDependencyType == SelectionDependencyType.Independent || (SelectionDependencyType == SelectionDependencyType.RequireSingleObject ? selected.Count == 1 : selected.Count > 0);
            if (Active) Enabled["TargetObjectsCriteria"] = string.IsNullOrWhiteSpace(TargetObjectsCriteria) || selected.Count > 0 && Fits(CriteriaOperator.Parse(TargetObjectsCriteria), selected.Cast<object>());
            Changed?.Invoke(this, EventArgs.Empty);
        }
        bool Fits(CriteriaOperator c, IEnumerable<object> objects) {
            bool Fit(object o) { try { return CriteriaEvaluator.Fit(c, o); } catch (InvalidOperationException) { return false; } }
            return TargetObjectsCriteriaMode == TargetObjectsCriteriaMode.TrueForAll ? objects.All(Fit) : objects.Any(Fit);
        }
        protected bool CanExecute(bool confirm = true) {
            UpdateState();
            if (!Active || !Enabled) return false;
            if (confirm && !string.IsNullOrEmpty(ConfirmationMessage) && Application?.ShowViewStrategy.AskConfirmation(ConfirmationMessage) == false) return false;
            var c = new CancelEventArgs(); Executing?.Invoke(this, c);
            return !c.Cancel;
        }
        protected void Run(ActionBaseEventArgs args, Action raise) {
            raise();
            if (args.ShowViewParameters.CreatedView != null) Application.ShowViewStrategy.ShowView(args.ShowViewParameters, new ShowViewSource(Controller.Frame, this));
            Executed?.Invoke(this, args); ExecuteCompleted?.Invoke(this, args);
        }
        public override string ToString() => Id + " " + Active + "/" + Enabled;
    }
    public class SimpleAction : ActionBase {
        public SimpleAction() { }
        public SimpleAction(IContainer container) : base(container) { }
        public SimpleAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public SimpleAction(Controller owner, string id, Persistent.Base.PredefinedCategory category) : base(owner, id, category.ToString()) { }
        public event EventHandler<SimpleActionExecuteEventArgs> Execute;
        public bool DoExecute() {
            if (!CanExecute()) return false;
            var a = new SimpleActionExecuteEventArgs(this, SelectedObjects, View?.CurrentObject);
            Run(a, () => Execute?.Invoke(this, a)); return true;
        }
    }
    public class ChoiceActionItem {
        public ChoiceActionItem() { }
        public ChoiceActionItem(string caption, object data) { Caption = caption; Data = data; }
        public ChoiceActionItem(string id, string caption, object data) : this(caption, data) { Id = id; }
        public string Id { get; set; }
        public string Caption { get; set; }
        public object Data { get; set; }
        public string ImageName { get; set; }
        public string Shortcut { get; set; }
        public string ToolTip { get; set; }
        public bool BeginGroup { get; set; }
        public ActiveItemsBehavior ActiveItemsBehavior { get; set; }
        public BoolList Active { get; } = new BoolList(true);
        public BoolList Enabled { get; } = new BoolList(true);
        public ChoiceActionItemCollection Items { get; } = new ChoiceActionItemCollection();
        public Model.IModelNode Model { get; set; }
        /// <summary>Active and, for RequireActiveItems, with an active item (or a target of its own).</summary>
        public bool IsVisible => Active && (ActiveItemsBehavior != ActiveItemsBehavior.RequireActiveItems || Items.Any(i => i.IsVisible) || Items.Count == 0 && Data != null);
        public override string ToString() => Caption ?? Id;
    }
    public class ChoiceActionItemCollection : List<ChoiceActionItem> {
        public ChoiceActionItem Find(string id) => this.Select(i => i.Id == id ? i : i.Items.Find(id)).FirstOrDefault(i => i != null);
    }
    public class SingleChoiceAction : ActionBase {
        public SingleChoiceAction() { }
        public SingleChoiceAction(IContainer container) : base(container) { }
        public SingleChoiceAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public ChoiceActionItemCollection Items { get; } = new ChoiceActionItemCollection();
        public SingleChoiceActionItemType ItemType { get; set; }
        public bool ShowItemsOnClick { get; set; }
        public ChoiceActionItem SelectedItem { get; set; }
        public event EventHandler<SingleChoiceActionExecuteEventArgs> Execute;
        /// <summary>Runs the item (null: the selected or first item); an item's id may be given instead.</summary>
        public bool DoExecute(ChoiceActionItem item) {
            item = item ?? SelectedItem ?? Items.FirstOrDefault();
            if (item == null || !item.Active || !item.Enabled || !CanExecute()) return false;
            var a = new SingleChoiceActionExecuteEventArgs(this, SelectedObjects, View?.CurrentObject, item);
            Run(a, () => Execute?.Invoke(this, a)); return true;
        }
        public bool DoExecute(string itemId) => DoExecute(Items.Find(itemId) ?? throw new ArgumentException("No item " + itemId + " in " + Id + "."));
    }
    public class ParametrizedAction : ActionBase {
        public ParametrizedAction() { }
        public ParametrizedAction(IContainer container) : base(container) { }
        public ParametrizedAction(Controller owner, string id, string category, Type valueType) : base(owner, id, category) { ValueType = valueType; }
        public Type ValueType { get; set; } = typeof(string);
        public object Value { get; set; }
        public string NullValuePrompt { get; set; }
        public string ShortCaption { get; set; }
        public event EventHandler<ParametrizedActionExecuteEventArgs> Execute;
        /// <summary>Runs with a value; typed text is read in the current culture, as the toolbar's editor reads it.</summary>
        public bool DoExecute(object value) {
            Value = value is string s && ValueType != typeof(string) && ValueType != null ? (s.Length == 0 ? null : TypeDescriptor.GetConverter(ValueType).ConvertFromString(null, System.Globalization.CultureInfo.CurrentCulture, s)) : value;
            if (!CanExecute(false)) return false;
            var a = new ParametrizedActionExecuteEventArgs(this, SelectedObjects, View?.CurrentObject, Value);
            Run(a, () => Execute?.Invoke(this, a)); return true;
        }
    }
    /// <summary>
    /// An action with a popup: ShowPopupWindow raises CustomizePopupWindowParams and gives the popup window (with its
    /// DialogController); accepting it (DoExecute(window) or the dialog's AcceptAction) commits the popup's own object
    /// space when SaveOnAccept, then raises Execute. DoExecute() does both at once.
    /// </summary>
    public class PopupWindowShowAction : ActionBase {
        public PopupWindowShowAction() { }
        public PopupWindowShowAction(IContainer container) : base(container) { }
        public PopupWindowShowAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public string AcceptButtonCaption { get; set; }
        public string CancelButtonCaption { get; set; }
        public bool IsSizeable { get; set; } = true;
        public event EventHandler<CustomizePopupWindowParamsEventArgs> CustomizePopupWindowParams;
        public event EventHandler<PopupWindowShowActionExecuteEventArgs> Execute;
        public event EventHandler Cancel;
        public Window ShowPopupWindow() {
            if (!CanExecute()) return null;
            var p = new CustomizePopupWindowParamsEventArgs(this);
            CustomizePopupWindowParams?.Invoke(this, p);
            if (p.View == null) return null;
            var dialog = p.DialogController ?? new DialogController();
            dialog.SourceFrame = Controller.Frame; dialog.SourceAction = this;
            if (AcceptButtonCaption != null) dialog.AcceptAction.Caption = AcceptButtonCaption;
            if (CancelButtonCaption != null) dialog.CancelAction.Caption = CancelButtonCaption;
            var source = new { selected = SelectedObjects, current = View?.CurrentObject };
            Window w = null;
            dialog.Accepted += (s, e) => { var a = new PopupWindowShowActionExecuteEventArgs(this, source.selected, source.current, w); Run(a, () => Execute?.Invoke(this, a)); };
            dialog.Cancelled += (s, e) => Cancel?.Invoke(this, EventArgs.Empty);
            w = Application.CreateWindow(p.Context, new Controller[] { dialog }, false);
            w.SetView(p.View, Controller.Frame);
            Application.ShowViewStrategy.ShowPopupWindow(w);
            return w;
        }
        public bool DoExecute(Window popupWindow) => popupWindow?.GetController<DialogController>()?.Accept() == true;
        public bool DoExecute() => DoExecute(ShowPopupWindow());
    }
}
namespace DevExpress.Persistent.Base { public enum PredefinedCategory { Unspecified, Edit, RecordEdit, View, Tools, Reports, Export, Filters, ObjectsCreation, PopupActions, Options, Save, Close } }
