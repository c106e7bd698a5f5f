// Stand-in for XAF's ReportsV2 storage, the dashboard data contract (DashboardCommon kept plain), the BaseImpl classes the code names, and the helpers the dashboards module calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Updating;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;
using DevExpress.Persistent.Base.ReportsV2;
using DevExpress.Persistent.BaseImpl;
using DevExpress.Xpo;
using DevExpress.XtraReports.UI;

namespace DevExpress.Persistent.Base {
    public static class PathHelper {
        /// <summary>The folder of the program (the entry assembly), else the application domain's base folder.</summary>
        public static string GetApplicationFolder() =>
            Assembly.GetEntryAssembly()?.Location is string l && l.Length > 0 ? Path.GetDirectoryName(l) : AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
    }
    public static class Tracing { public static string LogName { get; set; } }
    public interface IDashboardData { string Title { get; set; } string Content { get; set; } bool SynchronizeTitle { get; set; } }
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)]
    public class NavigationItemAttribute : Attribute {
        public NavigationItemAttribute() : this(true) { }
        public NavigationItemAttribute(bool isNavigationItem) { IsNavigationItem = isNavigationItem; }
        public NavigationItemAttribute(string groupName) : this(true) { GroupName = groupName; }
        public bool IsNavigationItem { get; } public string GroupName { get; }
    }
    public class VisibleInDashboardsAttribute : Attribute { public VisibleInDashboardsAttribute() : this(true) { } public VisibleInDashboardsAttribute(bool isVisible) { IsVisible = isVisible; } public bool IsVisible { get; } }
    [AttributeUsage(AttributeTargets.Class)]
    public class MediaDataObjectAttribute : Attribute {
        /// <summary>
        /// The key and binding property arguments are dropped, so only the data view binding
        /// property survives; XAF's attribute also exposes them as MediaDataKeyProperty and
        /// MediaDataBindingProperty.
        /// </summary>
        public MediaDataObjectAttribute(string mediaDataKeyProperty = null, string mediaDataBindingProperty = null, string mediaDataDataViewBindingProperty = null) { MediaDataDataViewBindingProperty = mediaDataDataViewBindingProperty; }
        public string MediaDataDataViewBindingProperty { get; }
    }
    public interface IValueManager<T> { T Value { get; set; } }
    public static class ValueManager {
        sealed class Slot<T> : IValueManager<T> { public T Value { get; set; } }
        static readonly Dictionary<(Type, string), object> slots = new Dictionary<(Type, string), object>();
        /// <summary>
        /// There is one process-wide slot per type and key, shared by every thread; XAF's value
        /// managers keep the value in platform storage, such as per web session, so separate users
        /// don't share it.
        /// </summary>
        public static IValueManager<T> GetValueManager<T>(string key) { lock (slots) return (IValueManager<T>)(slots.TryGetValue((typeof(T), key), out var s) ? s : slots[(typeof(T), key)] = new Slot<T>()); }
    }
}
namespace DevExpress.Persistent.BaseImpl {
    /// <summary>A stored report: its display name, data type and, for a predefined report, the report class.</summary>
    [NavigationItem("Reports")]
    public class ReportDataV2 : BaseObject, IReportDataV2 {
        string displayName, dataTypeName, predefinedReportTypeName; bool isInplaceReport; byte[] content;
        public ReportDataV2(Session session) : base(session) { }
        public string DisplayName { get => displayName; set => SetPropertyValue(nameof(DisplayName), ref displayName, value); }
        public string DataTypeName { get => dataTypeName; set => SetPropertyValue(nameof(DataTypeName), ref dataTypeName, value); }
        public bool IsInplaceReport { get => isInplaceReport; set => SetPropertyValue(nameof(IsInplaceReport), ref isInplaceReport, value); }
        public string PredefinedReportTypeName { get => predefinedReportTypeName; set => SetPropertyValue(nameof(PredefinedReportTypeName), ref predefinedReportTypeName, value); }
        public byte[] Content { get => content; set => SetPropertyValue(nameof(Content), ref content, value); }
        public Type DataType { get => dataTypeName == null ? null : ExpressApp.XafTypesInfo.Instance.FindTypeInfo(dataTypeName)?.Type; set => DataTypeName = value?.FullName; }
        public Type PredefinedReportType { get => predefinedReportTypeName == null ? null : ExpressApp.XafTypesInfo.Instance.FindTypeInfo(predefinedReportTypeName)?.Type; set => PredefinedReportTypeName = value?.FullName; }
        public bool IsPredefined => predefinedReportTypeName != null;
    }
    public class DashboardData : BaseObject, IDashboardData {
        string title, content; bool synchronizeTitle = true;
        public DashboardData(Session session) : base(session) { }
        public string Title { get => title; set => SetPropertyValue(nameof(Title), ref title, value); }
        [Size(SizeAttribute.Unlimited)] public string Content { get => content; set => SetPropertyValue(nameof(Content), ref content, value); }
        public bool SynchronizeTitle { get => synchronizeTitle; set => SetPropertyValue(nameof(SynchronizeTitle), ref synchronizeTitle, value); }
    }
    // Type tokens: the updater grants permissions on them and the module exports them.
    public class ModelDifference : BaseObject { public ModelDifference(Session session) : base(session) { } }
    public class ModelDifferenceAspect : BaseObject { public ModelDifferenceAspect(Session session) : base(session) { } }
    public class OidGenerator : BaseObject { public OidGenerator(Session session) : base(session) { } }
    public class Party : BaseObject { public Party(Session session) : base(session) { } }
    public class Person : Party { public Person(Session session) : base(session) { } }
    public class Country : BaseObject { public Country(Session session) : base(session) { } }
    public class Address : BaseObject { public Address(Session session) : base(session) { } }
    public class PhoneNumber : BaseObject { public PhoneNumber(Session session) : base(session) { } }
}
namespace DevExpress.ExpressApp.ReportsV2 {
    public enum ReportStoreModes { XML, DOM }
    public interface IReportObjectSpaceProvider { IObjectSpace CreateObjectSpace(Type type); }
    /// <summary>Report data lives in the application's store; the report classes' objects come from the application too.</summary>
    public static class ReportDataProvider {
        sealed class AppProvider : IReportObjectSpaceProvider {
            public IObjectSpace CreateObjectSpace(Type type) => (Application ?? throw new InvalidOperationException("No application has set up the ReportsModuleV2.")).CreateObjectSpace(type);
        }
        public static XafApplication Application { get; set; }
        public static IReportObjectSpaceProvider ReportObjectSpaceProvider { get; set; } = new AppProvider();
        public static ReportStorageBase ReportsStorage { get; set; } = new ReportStorageBase();
    }
    public class ReportStorageBase {
        /// <summary>The key of the report data, as text.</summary>
        public string GetReportContainerHandle(IReportDataV2 reportData) => reportData is BaseObject b ? b.Oid.ToString() : reportData?.DisplayName;
        public IReportDataV2 GetReportDataV2(IObjectSpace objectSpace, string handle) =>
            Guid.TryParse(handle, out var g) ? objectSpace.GetObjectByKey<ReportDataV2>(g) : objectSpace.FindObject<ReportDataV2>(new BinaryOperator("DisplayName", handle));
        /// <summary>A new instance of the predefined report class, titled with the display name.</summary>
        public XtraReport LoadReport(IReportDataV2 reportData) {
            var data = reportData as ReportDataV2 ?? throw new ArgumentException("No report data.", nameof(reportData));
            // Content is never read, so a report saved only as a layout, with no predefined class,
            // throws here; XAF's storage restores such a report from its saved layout.
            var type = data.PredefinedReportType ?? throw new InvalidOperationException("The report '" + data.DisplayName + "' is not a predefined report class that is loaded.");
            var report = (XtraReport)Activator.CreateInstance(type);
            if (string.IsNullOrEmpty(report.DisplayName)) report.DisplayName = data.DisplayName;
            return report;
        }
        public XtraReport LoadReport(string handle) => LoadReport(GetReportDataV2(ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(typeof(ReportDataV2)), handle));
    }
    /// <summary>Makes the reports' CollectionDataSources read from the application's object spaces.</summary>
    public class ReportsDataSourceHelper {
        readonly XafApplication app;
        public ReportsDataSourceHelper(XafApplication application) { app = application; }
        /// <summary>
        /// The report argument is ignored: a static ObjectSource is set for all reports, and each
        /// query opens a new object space from the application, whereas XAF sets up the data
        /// sources of the given report.
        /// </summary>
        public virtual void SetupBeforePrint(XtraReport report) { if (app != null) CollectionDataSource.ObjectSource = (t, c) => app.CreateObjectSpace(t).GetObjects(t, c); }
    }
    public sealed class ReportsModuleV2 : ModuleBase {
        public Type ReportDataType { get; set; } = typeof(ReportDataV2);
        /// <summary>
        /// EnableInplaceReports, ReportStoreMode and ShowAdditionalNavigation are only stored;
        /// nothing in this stub reads them, whereas in XAF they decide whether in-place reports are
        /// offered, how layouts are stored and whether extra navigation items appear.
        /// </summary>
        public bool EnableInplaceReports { get; set; } = true;
        public ReportStoreModes ReportStoreMode { get; set; }
        public bool ShowAdditionalNavigation { get; set; }
        public ReportsDataSourceHelper ReportsDataSourceHelper { get; private set; } = new ReportsDataSourceHelper(null);
        public static ReportsModuleV2 FindReportsModule(ModuleList modules) => modules.FindModule<ReportsModuleV2>();
        public override void Setup(XafApplication application) {
            base.Setup(application);
            ReportDataProvider.Application = application;
            ReportsDataSourceHelper = new ReportsDataSourceHelper(application);
            ReportsDataSourceHelper.SetupBeforePrint(null);
        }
        protected override IEnumerable<Type> GetDeclaredExportedTypes() => new[] { ReportDataType };
        protected override IEnumerable<Type> GetDeclaredControllerTypes() => new[] { typeof(ReportServiceController) };
    }
    public class PredefinedReportsUpdater : ModuleUpdater {
        readonly List<(Type report, string name, Type dataType, bool inplace)> reports = new List<(Type, string, Type, bool)>();
        public PredefinedReportsUpdater(XafApplication application, IObjectSpace objectSpace, Version currentDBVersion) : base(objectSpace, currentDBVersion) { Application = application; }
        public XafApplication Application { get; }
        public void AddPredefinedReport<T>(string displayName, Type dataType = null, bool isInplaceReport = false) where T : XtraReport => reports.Add((typeof(T), displayName, dataType, isInplaceReport));
        /// <summary>Stores (or updates) a ReportDataV2 per added report, found by its display name.</summary>
        public override void UpdateDatabaseAfterUpdateSchema() {
            foreach (var (report, name, dataType, inplace) in reports) {
                var data = ObjectSpace.FindObject<ReportDataV2>(new BinaryOperator("DisplayName", name)) ?? ObjectSpace.CreateObject<ReportDataV2>();
                data.DisplayName = name; data.PredefinedReportType = report; data.DataType = dataType; data.IsInplaceReport = inplace;
            }
        }
    }
    /// <summary>ShowPreview loads the report a handle names, sets the criteria on its ISupportCriteria data source and records them; a window layer shows it in ShowPreviewCore.</summary>
    public class ReportServiceController : ViewController {
        /// <summary>"Show Report" previews the report selected in the report list.</summary>
        public ReportServiceController() {
            var show = new SimpleAction(this, "ShowReportV2", "RecordEdit") { Caption = "Show Report", TargetObjectType = typeof(IReportDataV2), TargetViewType = ViewType.ListView, SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            show.Execute += (s, e) => ShowPreview(ReportDataProvider.ReportsStorage.GetReportContainerHandle((IReportDataV2)e.CurrentObject));
        }
        public string LastReportContainerHandle { get; private set; }
        public CriteriaOperator LastCriteria { get; private set; }
        public XtraReport LastReport { get; private set; }
        public void ShowPreview(string reportContainerHandle) => ShowPreview(reportContainerHandle, null);
        public virtual void ShowPreview(string reportContainerHandle, CriteriaOperator criteria) {
            LastReportContainerHandle = reportContainerHandle; LastCriteria = criteria;
            var report = ReportDataProvider.ReportsStorage.LoadReport(reportContainerHandle);
            if (criteria is object && report.DataSource is ISupportCriteria s) s.Criteria = criteria;
            ReportsModuleV2.FindReportsModule(Application.Modules)?.ReportsDataSourceHelper.SetupBeforePrint(report);
            LastReport = report;
            ShowPreviewCore(report);
        }
        /// <summary>
        /// Empty here, so ShowPreview loads and records the report but nothing is displayed; XAF's
        /// controller opens a preview of the report.
        /// </summary>
        protected virtual void ShowPreviewCore(XtraReport report) { }
    }
}
namespace DevExpress.DashboardCommon {
    public class DashboardTitle { public string Text { get; set; } }
    /// <summary>
    /// A dashboard kept as its XML: root "Dashboard" with a "Title Text=..." element and, under "DataSources", an
    /// "ObjectDataSource Name= ComponentName= Filter=" element per object data source holding "DataSource Type=" (the
    /// assembly-qualified name of the type it shows). Other elements are kept as they are.
    /// </summary>
    public class Dashboard : IDisposable {
        XDocument xml = new XDocument(new XElement("Dashboard"));
        public DashboardTitle Title { get; } = new DashboardTitle();
        public List<DashboardObjectDataSource> DataSources { get; } = new List<DashboardObjectDataSource>();
        public XDocument Xml => xml;
        public void LoadFromXDocument(XDocument document) {
            xml = new XDocument(document); Title.Text = (string)xml.Root?.Element("Title")?.Attribute("Text");
            DataSources.Clear();
            foreach (var e in xml.Root?.Element("DataSources")?.Elements("ObjectDataSource") ?? Enumerable.Empty<XElement>()) {
                var type = (string)e.Element("DataSource")?.Attribute("Type");
                DataSources.Add(new DashboardObjectDataSource { Name = (string)e.Attribute("Name"), ComponentName = (string)e.Attribute("ComponentName"), Filter = (string)e.Attribute("Filter"),
                    DataSource = type == null ? null : Type.GetType(type, false) ?? (object)type });
            }
        }
        public XDocument SaveToXDocument() {
            var d = new XDocument(xml);
            var t = d.Root.Element("Title") ?? new XElement("Title");
            if (t.Parent == null) d.Root.AddFirst(t);
            t.SetAttributeValue("Text", Title.Text);
            var sources = d.Root.Element("DataSources");
            sources?.Elements("ObjectDataSource").Remove();
            if (sources == null && DataSources.Count > 0) t.AddAfterSelf(sources = new XElement("DataSources"));
            foreach (var s in DataSources)
                sources.Add(new XElement("ObjectDataSource", new XAttribute("Name", s.Name ?? ""), new XAttribute("ComponentName", s.ComponentName ?? ""), s.Filter == null ? null : new XAttribute("Filter", s.Filter),
                    new XElement("DataSource", new XAttribute("Type", s.DataSource is Type type ? type.FullName + ", " + type.Assembly.GetName().Name : Convert.ToString(s.DataSource)))));
            return d;
        }
        public void Dispose() { foreach (var s in DataSources) s.Dispose(); }
    }
    /// <summary>An object data source: DataSource is the type whose objects it shows, Filter a criteria on them; Fill asks a fill service for them.</summary>
    public class DashboardObjectDataSource : IDisposable {
        public string Name { get; set; } public string ComponentName { get; set; } public object DataSource { get; set; } public string DataMember { get; set; } public string Filter { get; set; }
        public event EventHandler Disposed;
        /// <summary>The service's data for this source and its filter; the service is then told that the data's storage is made.</summary>
        public object Fill(IObjectDataSourceCustomFillService service) {
            var parameters = new ObjectDataSourceFillParameters { FilterExpression = CriteriaOperator.Parse(Filter) };
            var data = (service ?? throw new InvalidOperationException("No IObjectDataSourceCustomFillService fills the data source '" + Name + "'.")).GetData(this, parameters);
            parameters.DataSourceStorageCreated?.Invoke();
            return data;
        }
        public void Dispose() => Disposed?.Invoke(this, EventArgs.Empty);
    }
    public class ObjectDataSourceFillParameters {
        public CriteriaOperator FilterExpression { get; set; } public IEnumerable<string> DataFields { get; set; } = new string[0]; public Action DataSourceStorageCreated { get; set; }
    }
    public interface IObjectDataSourceCustomFillService { object GetData(DashboardObjectDataSource dataSource, ObjectDataSourceFillParameters fillParameters); }
}
namespace DevExpress.ExpressApp {
    /// <summary>A read-only list over an object space's collection whose item properties come from the type info.</summary>
    public class ProxyCollection : System.Collections.ObjectModel.ReadOnlyCollection<object>, ITypedList, IDisposable {
        XafPropertyDescriptorCollection properties;
        /// <summary>
        /// The items are copied into a list once, at construction, so later changes to the original
        /// collection don't show; XAF's ProxyCollection reads through to that collection.
        /// </summary>
        public ProxyCollection(IObjectSpace objectSpace, ITypeInfo typeInfo, object collection) : base((collection as IEnumerable)?.Cast<object>().ToList() ?? new List<object>()) {
            ObjectSpace = objectSpace; TypeInfo = typeInfo; OriginalCollection = collection;
        }
        public IObjectSpace ObjectSpace { get; } public ITypeInfo TypeInfo { get; } public object OriginalCollection { get; }
        public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors) { if (properties == null) { properties = CreatePropertyDescriptorCollection(TypeInfo); properties.Fill(); } return properties; }
        public string GetListName(PropertyDescriptor[] listAccessors) => TypeInfo.Name;
        protected virtual XafPropertyDescriptorCollection CreatePropertyDescriptorCollection(ITypeInfo typeInfo) => new XafPropertyDescriptorCollection(typeInfo);
        public void Dispose() { }
    }
}
namespace DevExpress.ExpressApp.Utils {
    public static class Guard {
        public static void ArgumentNotNull(object value, string name) { if (value == null) throw new ArgumentNullException(name); }
        public static void TypeArgumentIs(Type expected, Type actual, string name) { if (actual == null || !expected.IsAssignableFrom(actual)) throw new ArgumentException("The type " + actual + " is not " + expected + ".", name); }
    }
    /// <summary>
    /// Always false here, whereas XAF reports true when code runs inside the Visual Studio
    /// designer.
    /// </summary>
    public static class ModuleHelper { public static bool IsDesignMode => false; }
    public class ImageLoader { public static ImageLoader Instance { get; } = new ImageLoader(); public bool UseSvgImages { get; set; } }
    public class BusinessClassTypeConverter<T> : TypeConverter { }
    public class EnumDescriptor {
        readonly Type enumType;
        public EnumDescriptor(Type enumType) { this.enumType = enumType; }
        public string GetCaption(object value) {
            var name = value == null ? null : Enum.GetName(enumType, value);
            return name == null ? Convert.ToString(value) : enumType.GetField(name).GetCustomAttribute<XafDisplayNameAttribute>()?.DisplayName ?? CaptionHelper.ConvertCompoundName(name);
        }
        public static Type GetEnumType(Type type) { var u = type == null ? null : Nullable.GetUnderlyingType(type) ?? type; return u != null && u.IsEnum ? u : null; }
    }
    /// <summary>Whether a class is offered to dashboards: VisibleInDashboards, else [DefaultClassOptions].</summary>
    public class VisibleInDashboardsIndicator {
        public static VisibleInDashboardsIndicator Instance { get; private set; }
        public static void SetInstance(VisibleInDashboardsIndicator indicator) { Instance = indicator; }
        public virtual void GetIsVisibleInDashboards(ITypeInfo classInfo, ref bool isVisible) =>
            isVisible = classInfo.FindAttribute<VisibleInDashboardsAttribute>()?.IsVisible ?? classInfo.IsAttributeDefined<DefaultClassOptionsAttribute>(true);
    }
    /// <summary>As its base, but the model class's IsVisibleInDashboards decides.</summary>
    public class VisibleInDashboardsModelIndicator : VisibleInDashboardsIndicator {
        readonly IModelApplication model;
        public VisibleInDashboardsModelIndicator(IModelApplication model) { this.model = model; }
        public override void GetIsVisibleInDashboards(ITypeInfo classInfo, ref bool isVisible) {
            if (model?.BOModel.GetClass(classInfo.Type) is IModelClassDashboardsVisibility c) isVisible = c.IsVisibleInDashboards; else base.GetIsVisibleInDashboards(classInfo, ref isVisible);
        }
    }
    public class XafPropertyDescriptorCollection : PropertyDescriptorCollection {
        public XafPropertyDescriptorCollection(ITypeInfo typeInfo) : base(null) { TypeInfo = typeInfo; }
        public ITypeInfo TypeInfo { get; }
        internal void Fill() { foreach (var m in TypeInfo.Members) Add(CreatePropertyDescriptorCore(m, m.Name)); }
        protected virtual XafPropertyDescriptor CreatePropertyDescriptorCore(IMemberInfo memberInfo, string name) => new XafPropertyDescriptor(memberInfo, name);
    }
    public class XafPropertyDescriptor : PropertyDescriptor {
        public XafPropertyDescriptor(IMemberInfo memberInfo, string name) : base(name, null) { MemberInfo = memberInfo; }
        public IMemberInfo MemberInfo { get; }
        public override Type ComponentType => MemberInfo.Owner.Type;
        public override bool IsReadOnly => MemberInfo.IsReadOnly;
        public override Type PropertyType => MemberInfo.MemberType;
        public override bool CanResetValue(object component) => false;
        public override void ResetValue(object component) { }
        public override bool ShouldSerializeValue(object component) => false;
        public override object GetValue(object component) => MemberInfo.GetValue(component);
        public override void SetValue(object component, object value) => MemberInfo.SetValue(component, value);
    }
    public class BrowsableXafPropertyDescriptor : XafPropertyDescriptor {
        bool? browsable;
        public BrowsableXafPropertyDescriptor(IMemberInfo memberInfo, string name) : base(memberInfo, name) { }
        public void SetBrowsable(bool value) => browsable = value;
        public override bool IsBrowsable => browsable ?? MemberInfo.IsVisible;
    }
    public class MediaDataPropertyDescriptor : BrowsableXafPropertyDescriptor {
        public MediaDataPropertyDescriptor(IMemberInfo memberInfo, string name, MediaDataObjectAttribute attribute) : base(memberInfo, name) { Attribute = attribute; }
        public MediaDataObjectAttribute Attribute { get; }
    }
}
namespace DevExpress.ExpressApp.Utils.Reflection {
    public static class AssemblyHelper {
        /// <summary>The first loaded type named by one of the formats ("DevExpress.Persistent.BaseImpl.{0}").</summary>
        public static Type GetTypeFromBaseImpl(string name, params string[] formats) =>
            formats.Select(f => string.Format(f, name)).SelectMany(n => AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(n, false))).FirstOrDefault(t => t != null);
    }
}
namespace DevExpress.ExpressApp.Localization {
    public enum ExceptionId { DashboardsModuleResourceNotFound }
    public class SystemExceptionResourceLocalizer { }
    public static class ExceptionLocalizerTemplate<TLocalizer, TId> {
        /// <summary>
        /// Only DashboardsModuleResourceNotFound gets a message, a fixed English one with the first
        /// argument as the resource name; any other id gives the id followed by the arguments
        /// joined by commas, while XAF takes localized messages from its resources.
        /// </summary>
        public static string GetExceptionMessage(TId id, params object[] args) => Equals(id, ExceptionId.DashboardsModuleResourceNotFound) ? string.Format("The '{0}' resource is not found.", args) : id + " " + string.Join(", ", args);
    }
}
namespace DevExpress.ExpressApp.Design { public class ToolboxTabNameAttribute : Attribute { public ToolboxTabNameAttribute(string tabName) { TabName = tabName; } public string TabName { get; } } }
namespace DevExpress.Utils { public class DXToolboxItemAttribute : Attribute { public DXToolboxItemAttribute(bool value) { Value = value; } public bool Value { get; } } }
namespace DevExpress.ExpressApp.Xpo {
    /// <summary>PersistentAlias members are already evaluated on the objects' current state; nothing is left to customize.</summary>
    public static class CalculatedPersistentAliasHelper { public static void CustomizeTypesInfo(ITypesInfo typesInfo) { } }
}
