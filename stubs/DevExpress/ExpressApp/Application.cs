// Stand-in for XAF's application: setup of the module tree, object space providers, database update, logon, views, windows and the show-view strategy.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Security;
using DevExpress.ExpressApp.Updating;
using DevExpress.ExpressApp.Xpo;
using DevExpress.Persistent.BaseImpl;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp {
    public enum DatabaseUpdateMode { Never, UpdateDatabaseAlways, UpdateOldDatabase }
    public enum CheckCompatibilityType { ModuleInfo, DatabaseSchema }
    public enum InformationType { Success, Error, Warning, Info }
    public enum InformationPosition { Top, Bottom, Left, Right }
    public enum FrameworkSettingsCompatibilityMode { v20_1, v20_2, v21_1, v21_2, v22_1, v22_2, Latest }
    public static class FrameworkSettings { public static FrameworkSettingsCompatibilityMode DefaultSettingsCompatibilityMode { get; set; } = FrameworkSettingsCompatibilityMode.Latest; }
    public class ApplicationModulesManager { public static bool UseParallelTypesCollector { get; set; } }
    public class ObjectSpaceCreatedEventArgs : EventArgs {
        public ObjectSpaceCreatedEventArgs(IObjectSpace objectSpace) { ObjectSpace = objectSpace; }
        public IObjectSpace ObjectSpace { get; }
    }
    public class CreateCustomObjectSpaceProviderEventArgs : EventArgs {
        public CreateCustomObjectSpaceProviderEventArgs(string connectionString) { ConnectionString = connectionString; }
        public string ConnectionString { get; }
        /// <summary>
        /// Connection is always null in this stub, whatever the args were made with, unlike XAF,
        /// whose args hold the database connection they were created with when one was given
        /// instead of a connection string.
        /// </summary>
        public IDbConnection Connection => null;
        public List<IObjectSpaceProvider> ObjectSpaceProviders { get; } = new List<IObjectSpaceProvider>();
        public IObjectSpaceProvider ObjectSpaceProvider { get; set; }
    }
    public class DatabaseVersionMismatchEventArgs : HandledEventArgs {
        public DatabaseVersionMismatchEventArgs(DatabaseUpdater updater) { Updater = updater; }
        public DatabaseUpdater Updater { get; }
    }
    public class LogonEventArgs : EventArgs { public LogonEventArgs(object logonParameters) { LogonParameters = logonParameters; } public object LogonParameters { get; } }
    public class CustomizeLanguagesListEventArgs : EventArgs { public IList<string> Languages { get; } = new List<string> { "(Default language)", "en-US" }; }
    public class UserFriendlyException : Exception { public UserFriendlyException(string message) : base(message) { } public UserFriendlyException(Exception inner) : base(inner.Message, inner) { } }

    /// <summary>
    /// The application. Setup collects the modules (and those they require), their exported business classes and
    /// controllers, customizes the types info and builds the model; Start updates the database, logs on and opens
    /// the main window. Windows, popups, messages and confirmations go through ShowViewStrategy, which a window
    /// layer replaces; headless, it records them.
    /// </summary>
    public abstract class XafApplication : Component, ISupportInitialize {
        readonly List<Type> exportedTypes = new List<Type>(), controllerTypes = new List<Type>();
        protected XafApplication() { ShowViewStrategy = new ShowViewStrategyBase(this); }
        public string ApplicationName { get; set; }
        public string Title { get; set; }
        public string ConnectionString { get; set; }
        public DatabaseUpdateMode DatabaseUpdateMode { get; set; }
        public CheckCompatibilityType CheckCompatibilityType { get; set; }
        public bool EnableModelCache { get; set; }
        public bool LinkNewObjectToParentImmediately { get; set; } = true;
        public bool OptimizedControllersCreation { get; set; }
        public bool ExecuteStartupLogicBeforeClosingLogonWindow { get; set; }
        public bool DelayedViewItemsInitialization { get; set; }
        public object SplashScreen { get; set; }
        public ModuleList Modules { get; } = new ModuleList();
        public ISecurityStrategyBase Security { get; set; }
        public ITypesInfo TypesInfo => XafTypesInfo.Instance;
        public IModelApplication Model { get; private set; }
        public IReadOnlyList<Type> ExportedTypes => exportedTypes;
        public IReadOnlyList<Type> ControllerTypes => controllerTypes;
        public bool IsSetup { get; private set; }
        public bool IsLoggedOn { get; private set; }
        public ShowViewStrategyBase ShowViewStrategy { get; set; }
        public Window MainWindow { get; protected set; }
        public Exception LastException { get; private set; }
        public List<IObjectSpaceProvider> ObjectSpaceProviders { get; } = new List<IObjectSpaceProvider>();
        public IObjectSpaceProvider ObjectSpaceProvider => ObjectSpaceProviders.FirstOrDefault();
        public event EventHandler SetupComplete;
        public event EventHandler<LogonEventArgs> LoggedOn;
        public event EventHandler<ObjectSpaceCreatedEventArgs> ObjectSpaceCreated;
        public event EventHandler<DatabaseVersionMismatchEventArgs> DatabaseVersionMismatch;
        public event EventHandler<CustomizeLanguagesListEventArgs> CustomizeLanguagesList;
        public virtual void BeginInit() { }
        public virtual void EndInit() { }

        public void Setup() {
            if (IsSetup) return;
            var all = new ModuleList();
            void Add(ModuleBase m) {
                if (all.Any(x => x.GetType() == m.GetType())) return;
                foreach (var t in m.RequiredModuleTypes.ToList()) Add(Modules.FirstOrDefault(x => x.GetType() == t) ?? (ModuleBase)Activator.CreateInstance(t));
                all.Add(m);
            }
            foreach (var m in Modules.ToList()) Add(m);
            Modules.Clear(); Modules.AddRange(all);
            foreach (var m in Modules) m.Setup(this);
            if (ObjectSpaceProviders.Count == 0) {
                var args = new CreateCustomObjectSpaceProviderEventArgs(ConnectionString);
                CreateDefaultObjectSpaceProvider(args);
                ObjectSpaceProviders.AddRange(args.ObjectSpaceProviders);
                if (args.ObjectSpaceProvider != null) ObjectSpaceProviders.Add(args.ObjectSpaceProvider);
            }
            var security = Security as SecurityStrategy;
            foreach (var t in Modules.SelectMany(m => m.GetExportedTypes()).Concat(new[] { security?.UserType, security?.RoleType, typeof(ModuleInfo) }))
                if (t != null && !exportedTypes.Contains(t)) { exportedTypes.Add(t); TypesInfo.RegisterEntity(t); }
            foreach (var m in Modules) m.CustomizeTypesInfo(TypesInfo);
            foreach (var t in Modules.SelectMany(m => m.GetControllerTypes())) if (!controllerTypes.Contains(t)) controllerTypes.Add(t);
            // A framework controller that a platform module's descendant replaces (ReportServiceController by WinReportServiceController, the dashboards module's NewDashboardController by
            // the WinForms dashboards module's) is not made twice.
            bool Framework(Type t) => t.Namespace?.StartsWith("DevExpress.") == true;
            controllerTypes.RemoveAll(t => Framework(t) && controllerTypes.Any(d => d != t && Framework(d) && t.IsAssignableFrom(d)));
            var updaters = new ModelNodesGeneratorUpdaters();
            foreach (var m in Modules) { m.AddGeneratorUpdaters(updaters); m.ExtendModelInterfaces(new ModelInterfaceExtenders()); }
            Model = ApplicationModelBuilder.Build(this, exportedTypes, updaters);
            CustomizeLanguagesList?.Invoke(this, new CustomizeLanguagesListEventArgs());
            IsSetup = true;
            SetupComplete?.Invoke(this, EventArgs.Empty);
        }
        protected virtual void CreateDefaultObjectSpaceProvider(CreateCustomObjectSpaceProviderEventArgs args) {
            args.ObjectSpaceProviders.Add(new XPObjectSpaceProvider(args.ConnectionString, null));
            args.ObjectSpaceProviders.Add(new NonPersistentObjectSpaceProvider(TypesInfo, null));
        }
        public IObjectSpace CreateObjectSpace() => CreateObjectSpace(typeof(PersistentBase));
        /// <summary>An XPO object space for persistent types, a non-persistent one for the others.</summary>
        public IObjectSpace CreateObjectSpace(Type objectType) {
            var persistent = objectType == null || typeof(PersistentBase).IsAssignableFrom(objectType);
            var provider = ObjectSpaceProviders.FirstOrDefault(p => p is NonPersistentObjectSpaceProvider != persistent) ?? ObjectSpaceProviders.First();
            var os = provider.CreateObjectSpace();
            ObjectSpaceCreated?.Invoke(this, new ObjectSpaceCreatedEventArgs(os));
            return os;
        }

        // ---- database, logon, windows
        public DatabaseUpdater CreateDatabaseUpdater() => new DatabaseUpdater(this);
        /// <summary>Updates the database when a module is newer than the version stored for it (by DatabaseUpdateMode or the DatabaseVersionMismatch handler).</summary>
        public void CheckCompatibility() {
            var updater = CreateDatabaseUpdater();
            if (!updater.IsUpdateNeeded()) return;
            if (DatabaseUpdateMode != DatabaseUpdateMode.Never) { updater.Update(); return; }
            var e = new DatabaseVersionMismatchEventArgs(updater);
            DatabaseVersionMismatch?.Invoke(this, e);
            if (!e.Handled) throw new InvalidOperationException("The database is older than the application's modules: set DatabaseUpdateMode or handle DatabaseVersionMismatch.");
        }
        /// <summary>Updates the database, logs on (ShowLogonWindow) and opens the main window (ShowStartupWindow).</summary>
        public virtual void Start() {
            Setup();
            CheckCompatibility();
            if (Security != null && !IsLoggedOn && !ShowLogonWindow()) { Exit(); return; }
            ShowStartupWindow();
        }
        /// <summary>Headless: logs on with the authentication's LogonParameters. A window layer shows its logon dialog here; false cancels the start.</summary>
        protected virtual bool ShowLogonWindow() { Logon(); return true; }
        /// <summary>Authenticates against the user type, makes the security the current one and raises LoggedOn.</summary>
        public void Logon() {
            var security = Security as SecurityStrategy ?? throw new InvalidOperationException("Security is not a SecurityStrategy.");
            security.Logon(CreateObjectSpace(security.UserType));
            SecuritySystem.SetInstance(security);
            IsLoggedOn = true;
            LoggedOn?.Invoke(this, new LogonEventArgs(security.Authentication?.LogonParameters));
        }
        public void Logon(string userName, string password) {
            var p = (AuthenticationStandardLogonParameters)((SecurityStrategy)Security).Authentication.LogonParameters;
            p.UserName = userName; p.Password = password;
            Logon();
        }
        /// <summary>Creates the main window (its window controllers, ShowNavigationItemController among them, activate). A window layer shows it.</summary>
        protected virtual void ShowStartupWindow() { MainWindow = CreateWindow(TemplateContext.ApplicationWindow, null, true); }
        public virtual void Exit() { foreach (var w in ShowViewStrategy.Windows.ToList()) w.Close(); MainWindow?.Close(); MainWindow = null; }
        public virtual void HandleException(Exception e) {
            while (e is System.Reflection.TargetInvocationException && e.InnerException != null) e = e.InnerException;
            LastException = e;
            ShowViewStrategy.ShowMessage(e.Message, InformationType.Error, 5000, InformationPosition.Top);
        }
        public bool IsGranted(Type type, string operation) => !(Security is SecurityStrategy s) || s.IsGranted(type, operation);
        public bool IsGranted(object obj, string operation) => !(Security is SecurityStrategy s) || s.IsGranted(obj, operation);

        // ---- frames and controllers
        /// <summary>A window with every controller (the main window shows navigation views in the SDI UI types).</summary>
        public Window CreateWindow(string context, IEnumerable<Controller> controllers, bool isMain) =>
            new Window(this, context, CreateControllers(c => true).Concat(controllers ?? Enumerable.Empty<Controller>()), isMain);
        public NestedFrame CreateNestedFrame(ViewItem viewItem, string context) => new NestedFrame(this, context, viewItem, CreateControllers(c => !(c is WindowController)));
        IEnumerable<Controller> CreateControllers(Func<Controller, bool> fit) =>
            controllerTypes.Select(t => (Controller)Activator.CreateInstance(t)).Where(c => { if (!fit(c)) { c.Dispose(); return false; } c.Application = this; return true; }).ToList();

        // ---- views
        public string FindListViewId(Type type) => Model?.BOModel.GetClass(type)?.DefaultListView?.Id ?? type.Name + "_ListView";
        public string FindDetailViewId(Type type) => Model?.BOModel.GetClass(type)?.DefaultDetailView?.Id ?? type.Name + "_DetailView";
        public string FindLookupListViewId(Type type) => Model?.BOModel.GetClass(type)?.DefaultLookupListView?.Id ?? type.Name + "_LookupListView";
        IModelView ModelView(string id) => id == null ? null : Model?.Views[id];
        public DetailView CreateDetailView(IObjectSpace objectSpace, object obj) => CreateDetailView(objectSpace, obj, true);
        public DetailView CreateDetailView(IObjectSpace objectSpace, object obj, bool isRoot) => CreateDetailView(objectSpace, FindDetailViewId(obj.GetType()), isRoot, obj);
        public DetailView CreateDetailView(IObjectSpace objectSpace, string detailViewId, bool isRoot) => CreateDetailView(objectSpace, detailViewId, isRoot, null);
        /// <summary>A detail view by id; an id the model does not hold still gives a view (of the object's type).</summary>
        public DetailView CreateDetailView(IObjectSpace objectSpace, string detailViewId, bool isRoot, object obj) {
            var model = ModelView(detailViewId) as IModelDetailView;
            var type = obj?.GetType() ?? model?.ModelClass?.TypeInfo?.Type;
            return new DetailView(this, detailViewId, model, objectSpace, type, obj, isRoot);
        }
        /// <summary>A detail view of an object in the object space it came from (a new one for a persistent object of no known space).</summary>
        public DetailView CreateDetailView(object obj) {
            var os = (obj as IObjectSpaceLink)?.ObjectSpace ?? CreateObjectSpace(obj.GetType());
            return CreateDetailView(os, os is XPObjectSpace x && obj is PersistentBase p && p.Session != x.Session ? os.GetObject(obj) : obj);
        }
        public CollectionSourceBase CreateCollectionSource(IObjectSpace objectSpace, Type objectType, string listViewId) {
            var cs = new CollectionSource(objectSpace, objectType);
            var criteria = (ModelView(listViewId) as IModelListView)?.Criteria;
            if (!string.IsNullOrEmpty(criteria)) cs.Criteria["ModelCriteria"] = DevExpress.Data.Filtering.CriteriaOperator.Parse(criteria);
            return cs;
        }
        public ListView CreateListView(string listViewId, CollectionSourceBase collectionSource, bool isRoot) =>
            new ListView(this, listViewId, ModelView(listViewId) as IModelListView, collectionSource, isRoot);
        public ListView CreateListView(IObjectSpace objectSpace, Type objectType, bool isRoot) {
            var id = FindListViewId(objectType);
            return CreateListView(id, CreateCollectionSource(objectSpace, objectType, id), isRoot);
        }
        public DashboardView CreateDashboardView(IObjectSpace objectSpace, string dashboardViewId, bool isRoot) =>
            new DashboardView(this, dashboardViewId, ModelView(dashboardViewId) as IModelDashboardView, objectSpace, isRoot);
        /// <summary>The view a model id names (list, detail or dashboard), in a new object space; objectKey picks a detail view's object ("@CurrentUserID" the logged-on user).</summary>
        public View ProcessShortcut(ViewShortcut shortcut) {
            var model = ModelView(shortcut.ViewId);
            var kind = (model as ModelNode)?.Kind;
            if (kind == "DashboardView") return CreateDashboardView(CreateObjectSpace(), shortcut.ViewId, true);
            var type = (model as IModelObjectView)?.ModelClass?.TypeInfo?.Type ?? throw new InvalidOperationException("The model has no list or detail view " + shortcut.ViewId + ".");
            var os = CreateObjectSpace(type);
            if (kind == "ListView") return CreateListView(shortcut.ViewId, CreateCollectionSource(os, type, shortcut.ViewId), true);
            object key = shortcut.ObjectKey == "@CurrentUserID" ? SecuritySystem.CurrentUserId : shortcut.ObjectKey;
            var keyType = TypesInfo.FindTypeInfo(type).KeyMember?.MemberType;
            var obj = key == null ? os.CreateObject(type) : os.GetObjectByKey(type, key is string s && keyType != null && keyType != typeof(string) ? DevExpress.Xpo.Helpers.XpoValues.Parse(s, keyType) : key);
            return CreateDetailView(os, shortcut.ViewId, true, obj);
        }
    }
    public static class TemplateContext {
        public const string ApplicationWindow = "ApplicationWindow", View = "View", PopupWindow = "PopupWindow", LookupWindow = "LookupWindow", NestedFrame = "NestedFrame", LogonWindow = "LogonWindow";
    }
    public class ViewShortcut {
        public ViewShortcut(string viewId, string objectKey) { ViewId = viewId; ObjectKey = objectKey; }
        public string ViewId { get; set; } public string ObjectKey { get; set; }
        public override string ToString() => ViewId + (ObjectKey == null ? "" : "(" + ObjectKey + ")");
    }
    public class MessageOptions {
        public string Message { get; set; } public InformationType Type { get; set; } public int Duration { get; set; } = 5000;
        public InformationPosition Position { get; set; }
        public override string ToString() => Type + ": " + Message;
    }
    /// <summary>Shows views in new windows and records messages; a window layer overrides ShowViewCore, ShowMessage, ShowPopupWindow and AskConfirmation.</summary>
    public class ShowViewStrategyBase {
        public ShowViewStrategyBase(XafApplication application) { Application = application; }
        public XafApplication Application { get; }
        public List<MessageOptions> Messages { get; } = new List<MessageOptions>();
        public List<Window> Windows { get; } = new List<Window>();
        public Window LastWindow => Windows.LastOrDefault();
        public event EventHandler<MessageShownEventArgs> MessageShown;
        public event EventHandler<WindowEventArgs> WindowShown;
        public void ShowMessage(string message, InformationType type = InformationType.Success, int displayInterval = 5000, InformationPosition position = InformationPosition.Top) =>
            ShowMessage(new MessageOptions { Message = message, Type = type, Duration = displayInterval, Position = position });
        public virtual void ShowMessage(MessageOptions options) { Messages.Add(options); MessageShown?.Invoke(this, new MessageShownEventArgs(options)); }
        public void ShowView(ShowViewParameters parameters, ShowViewSource showViewSource) { if (parameters?.CreatedView != null) ShowViewCore(parameters, showViewSource); }
        /// <summary>The model's Options UIType: SingleWindowSDI and MultipleWindowSDI show a navigation item's view in the main window, the MDI types in a window of its own.</summary>
        public bool NavigationInMainWindow => ((Application.Model as ModelNode)?.GetNode("Options") as ModelNode)?.GetValue<string>("UIType")?.EndsWith("SDI") == true;
        /// <summary>The main window's navigation view in the SDI UI types; the view shown before closes.</summary>
        protected bool ShowInMainWindow(View view, ShowViewSource source) {
            if (!NavigationInMainWindow || !(source?.SourceAction?.Controller is SystemModule.ShowNavigationItemController) || !(source.SourceFrame is Window m && m.IsMain)) return false;
            var old = m.View; old?.RaiseClosing(); m.SetView(view, m); old?.RaiseClosed(); old?.Dispose();
            return true;
        }
        /// <summary>The view replaces the source frame's one for TargetWindow.Current, else it opens in a new window.</summary>
        protected virtual Window ShowViewCore(ShowViewParameters parameters, ShowViewSource source) {
            if (ShowInMainWindow(parameters.CreatedView, source)) return (Window)source.SourceFrame;
            if (parameters.TargetWindow == TargetWindow.Current && source?.SourceFrame != null && !(source.SourceFrame is Window m && m.IsMain)) {
                source.SourceFrame.SetView(parameters.CreatedView, source.SourceFrame); return source.SourceFrame as Window;
            }
            var w = Application.CreateWindow(parameters.Context ?? TemplateContext.View, parameters.Controllers, false);
            w.SetView(parameters.CreatedView, source?.SourceFrame);
            Windows.Add(w); w.Closed += (s, e) => Windows.Remove(w);
            WindowShown?.Invoke(this, new WindowEventArgs(w));
            return w;
        }
        /// <summary>Called with a popup window made by a PopupWindowShowAction; a window layer shows it as a dialog.</summary>
        public virtual void ShowPopupWindow(Window popupWindow) { }
        /// <summary>The control of a view (View.CreateControlsCore); headless there is none.</summary>
        public virtual object CreateViewControls(View view) => null;
        /// <summary>An action's ConfirmationMessage; headless, the answer is yes.</summary>
        public virtual bool AskConfirmation(string message) => true;
    }
    public class MessageShownEventArgs : EventArgs { public MessageShownEventArgs(MessageOptions options) { Options = options; } public MessageOptions Options { get; } }
    public class WindowEventArgs : EventArgs { public WindowEventArgs(Window window) { Window = window; } public Window Window { get; } }
}
namespace DevExpress.ExpressApp.Core { public class ControllersManager { public static bool UseParallelBatchControllerCreation { get; set; } } }
namespace DevExpress.ExpressApp.Updating {
    /// <summary>The database version of a module, stored when the database is updated.</summary>
    public class ModuleInfo : BaseObject {
        string name, version;
        public ModuleInfo(Session session) : base(session) { }
        public string Name { get => name; set => SetPropertyValue(nameof(Name), ref name, value); }
        public string Version { get => version; set => SetPropertyValue(nameof(Version), ref version, value); }
    }
    /// <summary>Runs every module's updaters in one object space (before- then after-schema steps), commits, and stores the module versions.</summary>
    public class DatabaseUpdater {
        readonly XafApplication app;
        public DatabaseUpdater(XafApplication application) { app = application; }
        /// <summary>The version stored for a module; null when the database has none (a new database).</summary>
        static Version Stored(IObjectSpace os, ModuleBase m) =>
            os.FindObject<ModuleInfo>(new DevExpress.Data.Filtering.BinaryOperator("Name", m.Name)) is ModuleInfo i && System.Version.TryParse(i.Version, out var v) ? v : null;
        public bool IsUpdateNeeded() { var os = app.CreateObjectSpace(typeof(ModuleInfo)); return app.Modules.Any(m => Stored(os, m) is Version v ? v < m.Version : true); }
        public void Update() {
            var os = app.CreateObjectSpace(typeof(ModuleInfo));
            var updaters = app.Modules.SelectMany(m => m.GetModuleUpdaters(os, Stored(os, m) ?? new Version(0, 0, 0, 0)) ?? Enumerable.Empty<ModuleUpdater>()).ToList();
            // No schema update runs between the before-schema and after-schema steps in this stub,
            // so the after-schema updaters see the same tables as the before-schema ones, unlike
            // XAF, whose database updater updates the schema between the two passes.
            foreach (var u in updaters) u.UpdateDatabaseBeforeUpdateSchema();
            foreach (var u in updaters) u.UpdateDatabaseAfterUpdateSchema();
            foreach (var m in app.Modules) {
                var info = os.FindObject<ModuleInfo>(new DevExpress.Data.Filtering.BinaryOperator("Name", m.Name)) ?? os.CreateObject<ModuleInfo>();
                info.Name = m.Name; info.Version = m.Version.ToString();
            }
            os.CommitChanges();
        }
    }
}
