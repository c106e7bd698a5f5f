// Stand-in for XAF's system module controllers: New, Save, Delete, Refresh, Close, full-text filter, list-to-detail, navigation, and the popup dialog.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Security;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp.SystemModule {
    public enum NewObjectActionItemListMode { Default, ExcludeBaseTypes, LastUsedItems }
    public class ObjectCreatingEventArgs : CancelEventArgs {
        public ObjectCreatingEventArgs(IObjectSpace objectSpace, Type objectType) { ObjectSpace = objectSpace; ObjectType = objectType; }
        public IObjectSpace ObjectSpace { get; set; } public Type ObjectType { get; } public object NewObject { get; set; } public bool ShowDetailView { get; set; } = true;
    }
    public class ObjectCreatedEventArgs : EventArgs {
        public ObjectCreatedEventArgs(object createdObject, IObjectSpace objectSpace) { CreatedObject = createdObject; ObjectSpace = objectSpace; }
        public object CreatedObject { get; } public IObjectSpace ObjectSpace { get; }
    }
    /// <summary>New: a new object of the view's type in a new object space (in the view's own for a nested list, added to it), shown in a detail view.</summary>
    public class NewObjectViewController : ViewController<ObjectView> {
        public NewObjectViewController() {
            NewObjectAction = new SingleChoiceAction(this, "New", nameof(PredefinedCategory.ObjectsCreation)) { Caption = "New", ItemType = SingleChoiceActionItemType.ItemIsOperation };
            NewObjectAction.Execute += (s, e) => New(e);
        }
        public SingleChoiceAction NewObjectAction { get; }
        public NewObjectActionItemListMode NewObjectActionItemListMode { get; set; }
        public event EventHandler<ObjectCreatingEventArgs> ObjectCreating;
        public event EventHandler<ObjectCreatedEventArgs> ObjectCreated;
        protected override void OnActivated() {
            base.OnActivated();
            var type = View.ObjectTypeInfo?.Type;
            NewObjectAction.Items.Clear();
            // Only the view's own type is offered, and NewObjectActionItemListMode is ignored,
            // unlike XAF, which also lists creatable descendant types according to that mode.
            if (type != null && !type.IsAbstract && !type.IsInterface) NewObjectAction.Items.Add(new ChoiceActionItem(type.FullName, CaptionHelper.GetClassCaption(type), type));
            NewObjectAction.Active["Creatable type"] = NewObjectAction.Items.Count > 0;
            NewObjectAction.Active["Security"] = type != null && Application.IsGranted(type, SecurityOperations.Create);
        }
        void New(SingleChoiceActionExecuteEventArgs e) {
            var type = e.SelectedChoiceActionItem?.Data as Type ?? View.ObjectTypeInfo.Type;
            var nested = !View.IsRoot;
            var creating = new ObjectCreatingEventArgs(nested ? View.ObjectSpace : Application.CreateObjectSpace(type), type);
            ObjectCreating?.Invoke(this, creating);
            if (creating.Cancel) return;
            var obj = creating.NewObject ?? creating.ObjectSpace.CreateObject(type);
            if (nested && View is ListView lv) lv.CollectionSource.Add(obj);
            ObjectCreated?.Invoke(this, new ObjectCreatedEventArgs(obj, creating.ObjectSpace));
            if (creating.ShowDetailView) e.ShowViewParameters.CreatedView = Application.CreateDetailView(creating.ObjectSpace, obj, !nested);
        }
    }
    /// <summary>Save, Save and Close, Cancel of a root view's object space; saving a detail view's object needs the Create or Write permission.</summary>
    public class ModificationsController : ViewController<ObjectView> {
        public ModificationsController() {
            SaveAction = new SimpleAction(this, "Save", nameof(PredefinedCategory.Save)) { Caption = "Save" };
            SaveAndCloseAction = new SimpleAction(this, "SaveAndClose", nameof(PredefinedCategory.Save)) { Caption = "Save and Close" };
            CancelAction = new SimpleAction(this, "Cancel", nameof(PredefinedCategory.Save)) { Caption = "Cancel" };
            SaveAction.Execute += (s, e) => Save();
            SaveAndCloseAction.Execute += (s, e) => { Save(); View.Close(); };
            CancelAction.Execute += (s, e) => { ObjectSpace.Rollback(); View.Refresh(); };
        }
        public SimpleAction SaveAction { get; }
        public SimpleAction SaveAndCloseAction { get; }
        public SimpleAction CancelAction { get; }
        protected override void OnActivated() { base.OnActivated(); foreach (var a in Actions) a.Active["Root view"] = View.IsRoot; }
        protected virtual void Save() {
            if (View is DetailView && View.CurrentObject is object o && !Application.IsGranted(o, ObjectSpace.IsNewObject(o) ? SecurityOperations.Create : SecurityOperations.Write))
                throw new UserFriendlyException("Saving the '" + CaptionHelper.GetClassCaption(o.GetType()) + "' object is prohibited by security rules.");
            ObjectSpace.CommitChanges();
        }
    }
    /// <summary>Delete: deletes the selected objects; a root view commits at once (a detail view then closes); a failed commit undeletes them.</summary>
    public class DeleteObjectsViewController : ViewController<ObjectView> {
        public DeleteObjectsViewController() {
            DeleteAction = new SimpleAction(this, "Delete", nameof(PredefinedCategory.Edit)) {
                Caption = "Delete", ConfirmationMessage = "You are about to delete the selected record(s). Do you want to proceed?", SelectionDependencyType = SelectionDependencyType.RequireMultipleObjects };
            DeleteAction.Execute += (s, e) => Delete(e.SelectedObjects.Cast<object>().ToList());
        }
        public SimpleAction DeleteAction { get; }
        protected override void OnActivated() { base.OnActivated(); DeleteAction.Active["Security"] = Application.IsGranted(View.ObjectTypeInfo?.Type, SecurityOperations.Delete); }
        void Delete(List<object> objects) {
            foreach (var o in objects) if (!Application.IsGranted(o, SecurityOperations.Delete)) throw new UserFriendlyException("Deleting the '" + CaptionHelper.GetClassCaption(o.GetType()) + "' object is prohibited by security rules.");
            foreach (var o in objects) ObjectSpace.Delete(o);
            if (View is ListView lv) foreach (var o in objects) lv.CollectionSource.Remove(o);
            if (!View.IsRoot) return;
            try { ObjectSpace.CommitChanges(); }
            catch { foreach (var o in objects.OfType<PersistentBase>()) o.SetMemberValue("GCRecord", null); if (View is ListView l) l.CollectionSource.Reload(); throw; }
            if (View is DetailView) View.Close();
        }
    }
    public class RefreshController : ViewController {
        public RefreshController() { RefreshAction = new SimpleAction(this, "Refresh", nameof(PredefinedCategory.View)) { Caption = "Refresh" }; RefreshAction.Execute += (s, e) => { ObjectSpace?.Refresh(); View.Refresh(); }; }
        public SimpleAction RefreshAction { get; }
        protected override void OnActivated() { base.OnActivated(); RefreshAction.Active["Root view"] = View.IsRoot; }
    }
    public class CloseWindowController : WindowController {
        public CloseWindowController() { TargetWindowType = WindowType.Child; CloseAction = new SimpleAction(this, "Close", nameof(PredefinedCategory.Close)) { Caption = "Close" }; CloseAction.Execute += (s, e) => Window.Close(); }
        public SimpleAction CloseAction { get; }
    }
    public class CustomProcessListViewSelectedItemEventArgs : HandledEventArgs {
        public CustomProcessListViewSelectedItemEventArgs(SimpleActionExecuteEventArgs innerArgs) { InnerArgs = innerArgs; }
        public SimpleActionExecuteEventArgs InnerArgs { get; }
    }
    /// <summary>Opens the current object of a list view in a detail view (its own object space for a root list).</summary>
    public class ListViewProcessCurrentObjectController : ViewController<ListView> {
        public ListViewProcessCurrentObjectController() {
            ProcessCurrentObjectAction = new SimpleAction(this, "ListViewShowObject", nameof(PredefinedCategory.View)) { Caption = "Open", SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            ProcessCurrentObjectAction.Execute += (s, e) => {
                var args = new CustomProcessListViewSelectedItemEventArgs(e); CustomProcessSelectedItem?.Invoke(this, args);
                if (args.Handled || View.CurrentObject == null) return;
                var os = View.IsRoot ? Application.CreateObjectSpace(View.ObjectTypeInfo.Type) : View.ObjectSpace;
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.GetObject(View.CurrentObject), View.IsRoot);
            };
        }
        public SimpleAction ProcessCurrentObjectAction { get; }
        public event EventHandler<CustomProcessListViewSelectedItemEventArgs> CustomProcessSelectedItem;
    }
    public class CustomBuildCriteriaEventArgs : HandledEventArgs {
        public CustomBuildCriteriaEventArgs(string searchText) { SearchText = searchText; }
        public string SearchText { get; } public CriteriaOperator Criteria { get; set; }
    }
    /// <summary>Full-text search of a list view: the text in any visible string member, or in the default property of a visible reference (or the CustomBuildCriteria result), filters the collection source.</summary>
    public class FilterController : ViewController<ListView> {
        public const string FullTextSearchCriteriaName = "FullTextSearchCriteria";
        public FilterController() {
            FullTextFilterAction = new ParametrizedAction(this, "FullTextSearch", nameof(PredefinedCategory.Filters), typeof(string)) { Caption = "Filter by Text" };
            FullTextFilterAction.Execute += (s, e) => {
                var text = e.ParameterCurrentValue as string;
                CriteriaOperator c = null;
                if (!string.IsNullOrEmpty(text)) {
                    var args = new CustomBuildCriteriaEventArgs(text); CustomBuildCriteria?.Invoke(this, args);
                    string Searched(DC.IMemberInfo m) => m.MemberType == typeof(string) ? m.Name : m.IsList || !(Application.Model?.BOModel.GetClass(m.MemberType)?.DefaultProperty is string d) ? null : m.Name + "." + d;
                    c = args.Handled ? args.Criteria : CriteriaOperator.Or(View.ObjectTypeInfo.Members.Where(m => m.IsVisible).Select(Searched).Where(n => n != null)
                        .Select(n => (CriteriaOperator)new FunctionOperator("Contains", new OperandProperty(n), new OperandValue(text))).ToArray());
                }
                View.CollectionSource.Criteria[FullTextSearchCriteriaName] = c;
            };
        }
        public ParametrizedAction FullTextFilterAction { get; }
        public event EventHandler<CustomBuildCriteriaEventArgs> CustomBuildCriteria;
    }
    public class CustomShowNavigationItemEventArgs : HandledEventArgs {
        public CustomShowNavigationItemEventArgs(SingleChoiceActionExecuteEventArgs actionArguments) { ActionArguments = actionArguments; }
        public SingleChoiceActionExecuteEventArgs ActionArguments { get; }
    }
    public class NavigationItemCreatedEventArgs : EventArgs {
        public NavigationItemCreatedEventArgs(ChoiceActionItem navigationItem, IModelNavigationItem modelNavigationItem) { NavigationItem = navigationItem; ModelNavigationItem = modelNavigationItem; }
        public ChoiceActionItem NavigationItem { get; } public IModelNavigationItem ModelNavigationItem { get; }
    }
    /// <summary>The navigation of the main window: an item per model navigation item that is visible and granted (a group while it has such items); running one shows its view.</summary>
    public class ShowNavigationItemController : WindowController {
        public ShowNavigationItemController() {
            TargetWindowType = WindowType.Main;
            ShowNavigationItemAction = new SingleChoiceAction(this, "ShowNavigationItem", "ViewsNavigation") { Caption = "Navigation", ItemType = SingleChoiceActionItemType.ItemIsOperation };
            ShowNavigationItemAction.Execute += (s, e) => {
                var args = new CustomShowNavigationItemEventArgs(e); CustomShowNavigationItem?.Invoke(this, args);
                if (!args.Handled && e.SelectedChoiceActionItem.Data is ViewShortcut vs) e.ShowViewParameters.CreatedView = Application.ProcessShortcut(vs);
            };
        }
        public SingleChoiceAction ShowNavigationItemAction { get; }
        public event EventHandler<CustomShowNavigationItemEventArgs> CustomShowNavigationItem;
        public event EventHandler<NavigationItemCreatedEventArgs> NavigationItemCreated;
        public event EventHandler ItemsInitialized;
        protected override void OnActivated() { base.OnActivated(); RecreateNavigationItems(); }
        public void RecreateNavigationItems() {
            ShowNavigationItemAction.Items.Clear();
            if (Application.Model != null) Fill(ShowNavigationItemAction.Items, ((ModelNode)Application.Model.NavigationItems).GetNode("Items"));
            ItemsInitialized?.Invoke(this, EventArgs.Empty);
        }
        void Fill(ChoiceActionItemCollection target, IModelNode items) {
            foreach (var m in (items as IEnumerable<IModelNavigationItem> ?? Enumerable.Empty<IModelNavigationItem>()).OrderBy(n => n.Index ?? 0).ToList()) {
                var viewId = m.GetValue<string>("ViewId");
                var item = new ChoiceActionItem(m.Id, m.Caption, viewId == null ? null : new ViewShortcut(viewId, m.GetValue<string>("ObjectKey"))) { ImageName = m.ImageName, Model = m };
                Fill(item.Items, m.GetNode("Items"));
                if (item.Data == null || item.Items.Count > 0) item.ActiveItemsBehavior = ActiveItemsBehavior.RequireActiveItems;
                item.Active["Visible"] = m.Visible;
                item.Active["Security"] = !(Application.Security is SecurityStrategy s) || s.IsGrantedNavigation(m.Path) || item.Items.Any(i => i.IsVisible);
                target.Add(item);
                NavigationItemCreated?.Invoke(this, new NavigationItemCreatedEventArgs(item, m));
            }
        }
        /// <summary>Adds a navigation item for a view to a group (made if missing) of the model.</summary>
        public static IModelNavigationItem GenerateNavigationItem(IModelApplication modelApplication, ViewShortcut shortcut, string groupName, string itemId, string caption) {
            var group = ((ModelNode)modelApplication.NavigationItems).Child("Items").Child(groupName, "Item");
            var item = group.Child("Items").Child(itemId, "Item");
            item.SetValue("ViewId", shortcut.ViewId);
            if (shortcut.ObjectKey != null) item.SetValue("ObjectKey", shortcut.ObjectKey);
            if (caption != null) item.Caption = caption;
            return item;
        }
    }
    /// <summary>The OK and Cancel of a popup window: OK commits the popup view's own object space when SaveOnAccept, then raises Accepting and Accepted, and closes the window.</summary>
    public class DialogController : WindowController {
        public DialogController() {
            AcceptAction = new SimpleAction(this, "DialogOK", nameof(PredefinedCategory.PopupActions)) { Caption = "OK", ActionMeaning = ActionMeaning.Accept };
            CancelAction = new SimpleAction(this, "DialogCancel", nameof(PredefinedCategory.PopupActions)) { Caption = "Cancel", ActionMeaning = ActionMeaning.Cancel };
            AcceptAction.Execute += (s, e) => {
                var os = Window.View?.ObjectSpace;
                if (SaveOnAccept && os != null && os != SourceFrame?.View?.ObjectSpace) os.CommitChanges();
                var a = new CancelEventArgs(); Accepting?.Invoke(this, a);
                if (a.Cancel) return;
                Accepted?.Invoke(this, EventArgs.Empty);
                if (CanCloseWindow) Window.Close();
            };
            CancelAction.Execute += (s, e) => { Cancelling?.Invoke(this, EventArgs.Empty); if (Window.View?.ObjectSpace != SourceFrame?.View?.ObjectSpace) Window.View?.ObjectSpace?.Rollback(); Cancelled?.Invoke(this, EventArgs.Empty); Window.Close(); };
        }
        public SimpleAction AcceptAction { get; }
        public SimpleAction CancelAction { get; }
        public bool SaveOnAccept { get; set; } = true;
        public bool CanCloseWindow { get; set; } = true;
        public Frame SourceFrame { get; set; }
        public ActionBase SourceAction { get; set; }
        public event EventHandler<CancelEventArgs> Accepting;
        public event EventHandler Accepted, Cancelling, Cancelled;
        public bool Accept() => AcceptAction.DoExecute();
        public bool Cancel() => CancelAction.DoExecute();
    }
}
