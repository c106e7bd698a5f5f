// Stand-in for XAF's modules: ModuleBase, the module list, module updaters and the framework's platform-independent module classes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Updating;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp {
    public class ModuleList : List<ModuleBase> {
        public T FindModule<T>() where T : ModuleBase => this.OfType<T>().FirstOrDefault();
        public ModuleBase FindModule(Type moduleType) => this.FirstOrDefault(moduleType.IsInstanceOfType);
    }
    /// <summary>
    /// A module. Its exported types are its declared ones (for an application's own module, the persistent and
    /// [DomainComponent] classes of its assembly) plus AdditionalExportedTypes; its controllers are its declared ones
    /// (for an application's own module, the non-abstract Controller classes of its assembly).
    /// </summary>
    public class ModuleBase : Component {
        public List<Type> RequiredModuleTypes { get; } = new List<Type>();
        public List<Type> AdditionalExportedTypes { get; } = new List<Type>();
        public List<Type> AdditionalControllerTypes { get; } = new List<Type>();
        public XafApplication Application { get; private set; }
        public string Name => GetType().Name;
        public virtual Version Version => GetType().Assembly.GetName().Version;
        bool IsFramework => GetType().Assembly == typeof(ModuleBase).Assembly || GetType().Assembly.GetName().Name.StartsWith("DevExpress.");
        public virtual void Setup(XafApplication application) { Application = application; }
        public virtual void Setup(ApplicationModulesManager moduleManager) { }
        public virtual void CustomizeTypesInfo(ITypesInfo typesInfo) { }
        public virtual IEnumerable<ModuleUpdater> GetModuleUpdaters(IObjectSpace objectSpace, Version versionFromDB) => ModuleUpdater.EmptyModuleUpdaters;
        public virtual void AddGeneratorUpdaters(ModelNodesGeneratorUpdaters updaters) { }
        public virtual void ExtendModelInterfaces(ModelInterfaceExtenders extenders) { }
        public IEnumerable<Type> GetExportedTypes() => GetDeclaredExportedTypes().Concat(AdditionalExportedTypes).Distinct();
        public IEnumerable<Type> GetControllerTypes() => GetDeclaredControllerTypes().Concat(AdditionalControllerTypes).Distinct();
        protected virtual IEnumerable<Type> GetDeclaredExportedTypes() => IsFramework ? Type.EmptyTypes
            : AssemblyTypes().Where(t => !t.IsGenericTypeDefinition && (typeof(PersistentBase).IsAssignableFrom(t) || t.IsDefined(typeof(DomainComponentAttribute), true)));
        protected virtual IEnumerable<Type> GetDeclaredControllerTypes() => IsFramework ? Type.EmptyTypes
            : AssemblyTypes().Where(t => !t.IsAbstract && !t.IsGenericTypeDefinition && typeof(Controller).IsAssignableFrom(t) && t.GetConstructor(Type.EmptyTypes) != null);
        protected virtual IEnumerable<Type> GetRegularTypes() => Type.EmptyTypes;
        IEnumerable<Type> AssemblyTypes() {
            try { return GetType().Assembly.GetTypes().Where(t => t.IsPublic || t.IsNestedPublic); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null && t.IsPublic); }
        }
    }
}
namespace DevExpress.ExpressApp.Updating {
    /// <summary>Seeds or converts a module's data while the database is updated.</summary>
    public class ModuleUpdater {
        public static readonly ModuleUpdater[] EmptyModuleUpdaters = new ModuleUpdater[0];
        protected ModuleUpdater(IObjectSpace objectSpace, Version currentDBVersion) { ObjectSpace = objectSpace; CurrentDBVersion = currentDBVersion; }
        public IObjectSpace ObjectSpace { get; }
        public Version CurrentDBVersion { get; }
        public virtual void UpdateDatabaseBeforeUpdateSchema() { }
        public virtual void UpdateDatabaseAfterUpdateSchema() { }
    }
}
namespace DevExpress.ExpressApp.SystemModule {
    /// <summary>The system module: the standard New, Save, Delete, Refresh, Close, filter, navigation and list controllers.</summary>
    public sealed class SystemModule : ModuleBase {
        /// <summary>
        /// Only these eight controllers are declared here, while XAF's system module declares many
        /// more. A controller outside this list is therefore never registered through this module.
        /// </summary>
        protected override IEnumerable<Type> GetDeclaredControllerTypes() => new[] { typeof(NewObjectViewController), typeof(ModificationsController), typeof(DeleteObjectsViewController),
            typeof(RefreshController), typeof(CloseWindowController), typeof(FilterController), typeof(ShowNavigationItemController), typeof(ListViewProcessCurrentObjectController) };
    }
}
namespace DevExpress.ExpressApp.Chart { public sealed class ChartModule : ModuleBase { } }
namespace DevExpress.ExpressApp.CloneObject { public sealed class CloneObjectModule : ModuleBase { public Type ClonerType { get; set; } } }
namespace DevExpress.Persistent.Base {
    /// <summary>The clone module's member copier: a member's value goes from the source object to the target.</summary>
    public class Cloner {
        public virtual void CopyMemberValue(Xpo.Metadata.XPMemberInfo memberInfo, Xpo.IXPSimpleObject sourceObject, Xpo.IXPSimpleObject targetObject) => memberInfo.SetValue(targetObject, memberInfo.GetValue(sourceObject));
    }
}
namespace DevExpress.ExpressApp.ConditionalAppearance { public sealed class ConditionalAppearanceModule : ModuleBase { } }
namespace DevExpress.ExpressApp.PivotGrid { public sealed class PivotGridModule : ModuleBase { } }
namespace DevExpress.ExpressApp.ViewVariantsModule { public sealed class ViewVariantsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Notifications {
    public sealed class NotificationsModule : ModuleBase {
        public bool CanAccessPostponedItems { get; set; } public TimeSpan NotificationsRefreshInterval { get; set; } public TimeSpan NotificationsStartDelay { get; set; }
        public bool ShowDismissAllAction { get; set; } public bool ShowNotificationsWindow { get; set; } public bool ShowRefreshAction { get; set; }
    }
}
namespace DevExpress.ExpressApp.Validation {
    public sealed class ValidationModule : ModuleBase {
        public bool AllowValidationDetailsAccess { get; set; } public bool IgnoreWarningAndInformationRules { get; set; }
        /// <summary>
        /// Only the persistence validation controller is declared here, while XAF's validation
        /// module also has others, such as the one that highlights broken rules in views.
        /// </summary>
        protected override IEnumerable<Type> GetDeclaredControllerTypes() => new[] { typeof(PersistenceValidationController) };
    }
}
