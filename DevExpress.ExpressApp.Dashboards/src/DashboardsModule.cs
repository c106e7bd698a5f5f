/*
 * Registers a dashboard data type with the application, along with its controllers, model
 * generators and a model extension, and provides static helpers for dashboard code. The
 * DashboardDataType property is resolved once, on first read or on assignment; the resolved type
 * decides the exported types, the default attributes added to its type info, and whether dashboard
 * controllers stay active. Setup subscribes to LoggedOn. On the first logon the handler
 * unsubscribes, installs a visibility indicator built from the application model, records the
 * application in DashboardsVisibleTypesProvider, and gives it to the shared DataProvider. The
 * AddDashboardData helpers create dashboard records by title, optionally reading their XML from an
 * embedded resource.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Design;
using DevExpress.ExpressApp.Localization;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Updating;
using DevExpress.ExpressApp.Utils;
using DevExpress.ExpressApp.Utils.Reflection;
using DevExpress.Persistent.Base;
using DevExpress.Utils;
namespace DevExpress.ExpressApp.Dashboards {
    [ToolboxBitmap(typeof(DashboardsModule), "Resources.Toolbox_Module_Dashboards.ico")]
    [ToolboxTabName("DX.22.2: XAF Modules")]
    [DXToolboxItem(true)]
    [Description("Contains base classes and services that are used by the DashboardsWindowsFormsModule and DashboardsAspNetModule.")]
    public sealed class DashboardsModule : ModuleBase {
        public const string DashboardDetailViewName = "DashboardViewer_DetailView";
        public const string DashboardViewItemId = "DashboardViewer";
        public const string DefaultDashboardDataCaption = "Dashboard";
        public const string DefaultDashboardDataProperty = "Title";
        public const string DefaultDashboardDataImageName = "BO_Dashboard";
        /// <summary>
        /// Static, so one provider is shared by every module instance. It is created on first read,
        /// and assigning null makes the next read create a fresh one.
        /// </summary>
        static DashboardDataProvider dataProvider;
        Type dashboardDataType;
        /// <summary>
        /// Separates "not yet resolved" from "resolved to null", so the default lookup runs at most
        /// once and an explicit null assignment is kept.
        /// </summary>
        bool isDashboardDataTypeInitialized;
        bool hideDirectDataSourceConnections;
        bool generateNavigationItem = true;
        public static DashboardDataProvider DataProvider {
            get {
                if (dataProvider == null) {
                    dataProvider = new DashboardDataProvider();
                }
                return dataProvider;
            }
            set {
                dataProvider = value;
            }
        }
        public override void Setup(XafApplication application) {
            base.Setup(application);
            application.LoggedOn += Application_LoggedOn;
        }
        protected override IEnumerable<Type> GetDeclaredExportedTypes() {
            // When no type is resolved, nothing is exported. This happens in design mode without a
            // default, or after an explicit null.
            if(DashboardDataType == null) {
                return Type.EmptyTypes;
            }
            return new Type[] { DashboardDataType };
        }
        [Description("Specifies the dashboard data type used by the Dashboards Module.")]
        [TypeConverter(typeof(BusinessClassTypeConverter<IDashboardData>))]
        public Type DashboardDataType {
            get {
                // The first read calls FindDefaultDataType, which throws outside design mode when
                // no DashboardData type is found.
                if(!isDashboardDataTypeInitialized) {
                    isDashboardDataTypeInitialized = true;
                    dashboardDataType = FindDefaultDataType();
                }
                return dashboardDataType;
            }
            set {
                // Any non-null type must implement IDashboardData. Null is accepted, and it makes
                // ActivateDashboardController deactivate dashboard controllers.
                if(value != null) {
                    Guard.TypeArgumentIs(typeof(IDashboardData), value, "DashboardDataType");
                }
                isDashboardDataTypeInitialized = true;
                dashboardDataType = value;
            }
        }
        [Description("Specifies whether or not the Reports | Dashboards navigation item is created automatically.")]
        [DefaultValue(true)]
        public bool GenerateNavigationItem {
            get { return generateNavigationItem; }
            set { generateNavigationItem = value; }
        }
        [Description("Specifies if the Data Source Wizard allows setting direct Database connections.")]
        [DefaultValue(false)]
        public bool HideDirectDataSourceConnections {
            get { return hideDirectDataSourceConnections; }
            set { hideDirectDataSourceConnections = value; }
        }
        public override void CustomizeTypesInfo(ITypesInfo typesInfo) {
            base.CustomizeTypesInfo(typesInfo);
            GetEnumCaptionOperator.Register();
            if(DashboardDataType != null) {
                ITypeInfo typeInfo = typesInfo.FindTypeInfo(DashboardDataType);
                // Each default is added only when the attribute is not already declared, inherited
                // ones included, so attributes written on the data class take precedence.
                if(!typeInfo.IsAttributeDefined<DisplayNameAttribute>(true)) {
                    typeInfo.AddAttribute(new DisplayNameAttribute(DefaultDashboardDataCaption));
                }
                if(!typeInfo.IsAttributeDefined<ImageNameAttribute>(true)) {
                    typeInfo.AddAttribute(new ImageNameAttribute(DefaultDashboardDataImageName));
                }
                // The default property, Title, is the same member AddDashboardData searches on
                // when it looks for an existing record.
                if(!typeInfo.IsAttributeDefined<XafDefaultPropertyAttribute>(true)) {
                    typeInfo.AddAttribute(new XafDefaultPropertyAttribute(DefaultDashboardDataProperty));
                }
            }
        }
        public override void AddGeneratorUpdaters(ModelNodesGeneratorUpdaters updaters) {
            base.AddGeneratorUpdaters(updaters);
            // Each generator is given this module instance.
            updaters.Add(new DashboardsClassNodesGenerator(this));
            updaters.Add(new DashboardsViewsNodesGenerator(this));
            updaters.Add(new DashboardsNavigationNodeGenerator(this));
        }
        public override void ExtendModelInterfaces(ModelInterfaceExtenders extenders) {
            base.ExtendModelInterfaces(extenders);
            extenders.Add<IModelClass, IModelClassDashboardsVisibility>();
        }
        public override IEnumerable<ModuleUpdater> GetModuleUpdaters(IObjectSpace objectSpace, Version versionFromDB) {
            return ModuleUpdater.EmptyModuleUpdaters;
        }
        void Application_LoggedOn(object sender, LogonEventArgs e) {
            // Unsubscribing first means any later LoggedOn event does not run this setup again.
            Application.LoggedOn -= Application_LoggedOn;
            VisibleInDashboardsIndicator.SetInstance(new VisibleInDashboardsModelIndicator(Application.Model));
            DashboardsVisibleTypesProvider.Initialize(Application);
            DataProvider.ContextApplication = Application;
        }
        Type FindDefaultDataType() {
            // Searches for a type named DashboardData, substituting the name for {0} in each of
            // the two namespace patterns.
            Type result = AssemblyHelper.GetTypeFromBaseImpl("DashboardData", "DevExpress.Persistent.BaseImpl.{0}", "DevExpress.Persistent.BaseImpl.EF.{0}");
            // In design mode a missing type yields null instead of an exception.
            if(result == null && !ModuleHelper.IsDesignMode) {
                throw new Exception("Cannot find the DashboardData type.");
            }
            return result;
        }
        protected override IEnumerable<Type> GetDeclaredControllerTypes() {
            return new Type[] {
                typeof(DashboardNavigationController),
                typeof(NewDashboardController),
                typeof(HideDetailViewActionsController),
                typeof(DashboardNewObjectActionCustomizationController)
            };
        }
        protected override IEnumerable<Type> GetRegularTypes() {
            return new Type[] { typeof(IModelDashboardNavigationItem), typeof(ModelDashboardNavigationItemDomainLogic) };
        }
        #region Global Helpers
        /// <summary>
        /// Throws when the application has no DashboardsModule, unlike FindDashboardModule, which
        /// returns null.
        /// </summary>
        public static Type FindDashboardDataType(XafApplication application) {
            DashboardsModule module = application.Modules.FindModule<DashboardsModule>();
            Guard.ArgumentNotNull(module, "DashboardsModule");
            return module.DashboardDataType;
        }
        public static DashboardsModule FindDashboardModule(ModuleList modules) {
            Guard.ArgumentNotNull(modules, "modules");
            DashboardsModule module = modules.FindModule<DashboardsModule>();
            return module;
        }
        /// <summary>
        /// Each failed check sets its own named Active item to false, so the reason the controller
        /// is off can be read from Active. Returns true only when the module is present and has a
        /// data type.
        /// </summary>
        public static bool ActivateDashboardController(Controller controller) {
            DashboardsModule module = FindDashboardModule(controller.Application.Modules);
            if(module == null) {
                controller.Active.SetItemValue("Application.Modules contains DashboardsModule", false);
                return false;
            }
            if(module.DashboardDataType == null) {
                controller.Active.SetItemValue("DashboardsModule.DashboardDataType is assigned", false);
                return false;
            }
            return true;
        }
        #endregion
        #region AddDashboardData
        /// <summary>
        /// Reads the whole embedded resource as text and disposes the stream. A missing resource
        /// raises a localized exception that includes the resource name.
        /// </summary>
        static string GetDashboardXml(Assembly assembly, string resourceName) {
            string result = null;
            using(Stream stream = assembly.GetManifestResourceStream(resourceName)) {
                if(stream != null) {
                    using(StreamReader reader = new StreamReader(stream)) {
                        result = reader.ReadToEnd();
                    }
                } else {
                    throw new Exception(ExceptionLocalizerTemplate<SystemExceptionResourceLocalizer, ExceptionId>.GetExceptionMessage(ExceptionId.DashboardsModuleResourceNotFound, resourceName));
                }
            }
            return result;
        }
        /// <summary>
        /// Returns an existing object whose Title equals the title unchanged, ignoring xml.
        /// Otherwise it creates a new object in the object space, and nothing is committed here.
        /// For example, calling it twice with "Sales" in the same object space returns the same
        /// object the second time only if FindObject sees the uncommitted first one.
        /// </summary>
        public static T AddDashboardData<T>(IObjectSpace objectSpace, string title, string xml) where T : IDashboardData {
            T data = objectSpace.FindObject<T>(new BinaryOperator(DefaultDashboardDataProperty, title));
            if(data == null) {
                data = objectSpace.CreateObject<T>();
                data.Title = title;
                data.Content = xml;
                // SynchronizeTitle is set to false only on newly created objects.
                data.SynchronizeTitle = false;
            }
            return data;
        }
        public static T AddDashboardDataFromResources<T>(IObjectSpace objectSpace, string title, Assembly assembly, string embeddedResourceName) where T : IDashboardData {
            string xml = GetDashboardXml(assembly, embeddedResourceName);
            return AddDashboardData<T>(objectSpace, title, xml);
        }
        #endregion
    }
    /// <summary>
    /// Answers visibility and caption queries for business classes on behalf of dashboard code,
    /// using the indicator and the application recorded at logon.
    /// </summary>
    public static class DashboardsVisibleTypesProvider {
        public static XafApplication Application {
            // The application is kept in a ValueManager slot under a fixed key rather than in a
            // static field, so its lifetime follows that ValueManager's storage.
            get { return ValueManager.GetValueManager<XafApplication>("DashboardsVisibleTypesProvider_XafApplication").Value; }
            set { ValueManager.GetValueManager<XafApplication>("DashboardsVisibleTypesProvider_XafApplication").Value = value; }
        }
        public static void Initialize(XafApplication application) {
            // The first caller wins, and later calls leave the stored application as it is.
            if(Application == null) {
                Application = application;
            }
        }
        public static bool IsTypeVisibleInDashboards(ITypeInfo classInfo) {
            bool isVisible = false;
            VisibleInDashboardsIndicator indicator = VisibleInDashboardsIndicator.Instance;
            // Before an indicator instance is set, every type reports not visible.
            if(indicator != null) {
                indicator.GetIsVisibleInDashboards(classInfo, ref isVisible);
            }
            return isVisible;
        }
        public static Dictionary<Type, string> GetTypesCaptions(XafApplication application) {
            Dictionary<Type, string> typeDictionary = new Dictionary<Type, string>();
            IModelBOModel boModel = application.Model.BOModel;
            if(boModel != null) {
                foreach(IModelClass modelClass in boModel) {
                    // A class is included only if its model node carries the dashboards visibility
                    // extension, is marked visible, and resolves to a CLR type. If two model
                    // classes share a type, the later caption overwrites the earlier one.
                    if((modelClass is IModelClassDashboardsVisibility) && ((IModelClassDashboardsVisibility)modelClass).IsVisibleInDashboards && modelClass.TypeInfo != null && modelClass.TypeInfo.Type != null) {
                        typeDictionary[modelClass.TypeInfo.Type] = modelClass.Caption;
                    }
                }
            }
            return typeDictionary;
        }
        public static Dictionary<Type, string> GetTypesCaptions() {
            // Uses the application stored by Initialize.
            return GetTypesCaptions(Application);
        }
    }
}
