// Stand-in for XAF's security strategy: standard authentication, the permission objects roles store, and the checks made from them.
using System;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Model.NodeGenerators;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
using DevExpress.Persistent.BaseImpl;
using DevExpress.Persistent.BaseImpl.PermissionPolicy;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp.Security {
    public enum PermissionsReloadMode { CacheOnFirstAccess, NoCache }
    public static class SecurityOperations {
        public const string Read = "Read", Write = "Write", Create = "Create", Delete = "Delete", Navigate = "Navigate";
        public const string ReadWriteAccess = "Read;Write", CRUDAccess = "Create;Read;Write;Delete", FullObjectAccess = "Read;Write;Delete;Navigate",
            FullAccess = "Create;Read;Write;Delete;Navigate", ReadOnlyAccess = "Read;Navigate", Delimiter = ";";
        internal static IEnumerable<string> Split(string operations) => (operations ?? "").Split(';').Select(o => o.Trim()).Where(o => o.Length > 0);
    }
    public class AuthenticationStandardLogonParameters { public string UserName { get; set; } public string Password { get; set; } }
    public class AuthenticationException : UserFriendlyException { public AuthenticationException(string userName, string message) : base(message) { UserName = userName; } public string UserName { get; } }
    public abstract class AuthenticationBase {
        object logonParameters;
        public Type LogonParametersType { get; set; } = typeof(AuthenticationStandardLogonParameters);
        public object LogonParameters { get => logonParameters ?? (logonParameters = Activator.CreateInstance(LogonParametersType)); set => logonParameters = value; }
        public abstract object Authenticate(IObjectSpace objectSpace, Type userType);
    }
    /// <summary>User name and password: the active user of the user type with that UserName whose ComparePassword accepts the password.</summary>
    public class AuthenticationStandard : AuthenticationBase {
        public override object Authenticate(IObjectSpace objectSpace, Type userType) {
            var p = (AuthenticationStandardLogonParameters)LogonParameters;
            var user = objectSpace.FindObject(userType, new BinaryOperator("UserName", p.UserName ?? "")) as IAuthenticationStandardUser;
            if (user == null || !user.ComparePassword(p.Password ?? "") || !user.IsActive)
                throw new AuthenticationException(p.UserName, "Login failed for '" + p.UserName + "'. Make sure your user name and password are correct.");
            return user;
        }
    }
    /// <summary>
    /// The security of a logged-on user. An administrative role may do everything. Otherwise a role grants an
    /// operation on an object by its object permissions whose criteria fit the object, else by the type permission of
    /// the nearest ancestor type, else by its PermissionPolicy; a navigation item by the navigation permission of its
    /// path (or of a group above it), else by the policy. The user may do what any of the roles grants.
    /// </summary>
    public class SecurityStrategy : ISecurityStrategyBase {
        sealed class RoleData {
            public bool Admin; public SecurityPermissionPolicy Policy;
            public List<PermissionPolicyTypePermissionObject> Types; public List<PermissionPolicyObjectPermissionsObject> Objects; public List<PermissionPolicyNavigationPermissionObject> Navigation;
        }
        List<RoleData> roles = new List<RoleData>();
        public static string AdministratorRoleName { get; set; } = "Administrators";
        public Type UserType { get; set; }
        public Type RoleType { get; set; }
        public AuthenticationBase Authentication { get; set; }
        /// <summary>
        /// This value is stored but never read in this stub, unlike XAF, where it lets an anonymous
        /// user use the application without logging on.
        /// </summary>
        public bool AllowAnonymousAccess { get; set; }
        /// <summary>
        /// This value is stored but never read in this stub. Permissions load only in Logon or
        /// through an explicit ReloadPermissions call, unlike XAF, which uses this mode to decide
        /// when to reload them.
        /// </summary>
        public PermissionsReloadMode PermissionsReloadMode { get; set; }
        public object User { get; private set; }
        public object UserId { get; private set; }
        public string UserName => (User as ISecurityUser)?.UserName;
        public bool IsAuthenticated => User != null;
        public IObjectSpace LogonObjectSpace { get; private set; }
        public void Logon(IObjectSpace objectSpace) {
            User = Authentication.Authenticate(objectSpace, UserType);
            UserId = objectSpace.GetKeyValue(User);
            LogonObjectSpace = objectSpace;
            ReloadPermissions();
        }
        public void Logoff() { User = null; UserId = null; roles.Clear(); }
        /// <summary>Reads the roles of the user and their permission objects again.</summary>
        public void ReloadPermissions() {
            var os = LogonObjectSpace;
            // Member permission objects are never loaded, so member-level rules have no effect in
            // this stub, unlike XAF, which applies them to individual properties.
            roles = ((User as ISecurityUserWithRoles)?.Roles ?? new List<ISecurityRole>()).OfType<PermissionPolicyRole>().Select(r => new RoleData {
                Admin = r.IsAdministrative, Policy = r.PermissionPolicy,
                Types = os.GetObjects<PermissionPolicyTypePermissionObject>(new BinaryOperator("Role", r)).ToList(),
                Objects = os.GetObjects<PermissionPolicyObjectPermissionsObject>(new BinaryOperator("TypePermissionObject.Role", r)).ToList(),
                Navigation = os.GetObjects<PermissionPolicyNavigationPermissionObject>(new BinaryOperator("Role", r)).ToList() }).ToList();
        }
        public bool IsAdministrator => roles.Any(r => r.Admin);
        public bool IsGranted(Type type, string operation) => User == null || type == null || roles.Any(r => Grants(r, type, null, operation));
        public bool IsGranted(object obj, string operation) => obj is Type t ? IsGranted(t, operation) : User == null || obj == null || roles.Any(r => Grants(r, obj.GetType(), obj, operation));
        static int Distance(Type t, Type target) { int d = 0; for (; t != null && t != target; t = t.BaseType) d++; return t == null ? int.MaxValue : d; }
        static bool Grants(RoleData r, Type type, object obj, string op) {
            if (r.Admin) return true;
            if (obj != null) {
                var states = r.Objects.Where(o => o.TypePermissionObject?.TargetType?.IsAssignableFrom(type) == true && o.GetState(op) != null
                    && CriteriaEvaluator.Fit(string.IsNullOrEmpty(o.Criteria) ? null : CriteriaOperator.Parse(o.Criteria), obj)).Select(o => o.GetState(op)).ToList();
                if (states.Count > 0) return !states.Contains(SecurityPermissionState.Deny);
            }
            var typeState = r.Types.Where(t => t.TargetType?.IsAssignableFrom(type) == true && t.GetState(op) != null).OrderBy(t => Distance(type, t.TargetType)).Select(t => t.GetState(op)).FirstOrDefault();
            return typeState != null ? typeState == SecurityPermissionState.Allow : r.Policy == SecurityPermissionPolicy.AllowAllByDefault || r.Policy == SecurityPermissionPolicy.ReadOnlyAllByDefault && (op == SecurityOperations.Read || op == SecurityOperations.Navigate);
        }
        /// <summary>Whether a navigation item ("Application/NavigationItems/Items/Sales/Items/NewInvoice") is shown.</summary>
        public bool IsGrantedNavigation(string itemPath) => User == null || roles.Any(r => r.Admin || (r.Navigation.Where(n => n.NavigateState != null && (itemPath == n.ItemPath || itemPath.StartsWith(n.ItemPath + "/")))
            .OrderByDescending(n => n.ItemPath.Length).Select(n => n.NavigateState).FirstOrDefault() ?? (r.Policy == SecurityPermissionPolicy.DenyAllByDefault ? SecurityPermissionState.Deny : SecurityPermissionState.Allow)) == SecurityPermissionState.Allow);
    }
    public class SecurityStrategyComplex : SecurityStrategy {
        public SecurityStrategyComplex() { }
        public SecurityStrategyComplex(Type userType, Type roleType, AuthenticationBase authentication) { UserType = userType; RoleType = roleType; Authentication = authentication; }
    }
    public class EditModelPermission { public static bool AlwaysGranted { get; set; } }
    /// <summary>The security module: exports the permission classes and adds the "MyDetails" navigation item (the logged-on user's detail view).</summary>
    public sealed class SecurityModule : ModuleBase {
        protected override IEnumerable<Type> GetDeclaredExportedTypes() => new[] { typeof(PermissionPolicyTypePermissionObject), typeof(PermissionPolicyObjectPermissionsObject),
            typeof(PermissionPolicyMemberPermissionsObject), typeof(PermissionPolicyNavigationPermissionObject) };
        public override void AddGeneratorUpdaters(ModelNodesGeneratorUpdaters updaters) { updaters.Add(new MyDetailsUpdater(this)); }
        sealed class MyDetailsUpdater : ModelNodesGeneratorUpdater<NavigationItemNodeGenerator> {
            readonly SecurityModule module;
            public MyDetailsUpdater(SecurityModule module) { this.module = module; }
            public override void UpdateNode(ModelNode node) {
                if ((module.Application?.Security as SecurityStrategy)?.UserType is Type t)
                    ShowNavigationItemController.GenerateNavigationItem(node.Application, new ViewShortcut(t.Name + "_DetailView", "@CurrentUserID"), "Default", "MyDetails", "My Details");
            }
        }
    }
    /// <summary>The permission helpers of a role, as the database updater calls them; each stores permission objects owned by the role.</summary>
    public static class PermissionSettingHelper {
        static PermissionPolicyTypePermissionObject TypePermission(PermissionPolicyRole role, Type type) =>
            role.Session.FindObject<PermissionPolicyTypePermissionObject>(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.And(new BinaryOperator("Role", role), new BinaryOperator("TargetTypeFullName", type.FullName)))
            ?? new PermissionPolicyTypePermissionObject(role.Session) { Role = role, TargetType = type };
        public static PermissionPolicyTypePermissionObject AddTypePermission<T>(this PermissionPolicyRole role, string operations, SecurityPermissionState? state) => role.AddTypePermission(typeof(T), operations, state);
        public static PermissionPolicyTypePermissionObject AddTypePermission(this PermissionPolicyRole role, Type type, string operations, SecurityPermissionState? state) {
            var p = TypePermission(role, type);
            foreach (var op in SecurityOperations.Split(operations)) p.SetState(op, state);
            return p;
        }
        /// <summary>The type permission for T and for each registered descendant of T.</summary>
        public static void AddTypePermissionsRecursively<T>(this PermissionPolicyRole role, string operations, SecurityPermissionState? state) {
            foreach (var t in new[] { typeof(T) }.Concat(XafTypesInfo.Instance.PersistentTypes.Select(i => i.Type).Where(t => t != typeof(T) && typeof(T).IsAssignableFrom(t))))
                role.AddTypePermission(t, operations, state);
        }
        public static PermissionPolicyObjectPermissionsObject AddObjectPermission<T>(this PermissionPolicyRole role, string operations, string criteria, SecurityPermissionState? state) {
            var p = new PermissionPolicyObjectPermissionsObject(role.Session) { TypePermissionObject = TypePermission(role, typeof(T)), Criteria = criteria };
            foreach (var op in SecurityOperations.Split(operations)) p.SetState(op, state);
            return p;
        }
        public static PermissionPolicyMemberPermissionsObject AddMemberPermission<T>(this PermissionPolicyRole role, string operations, string members, string criteria, SecurityPermissionState? state) {
            var p = new PermissionPolicyMemberPermissionsObject(role.Session) { TypePermissionObject = TypePermission(role, typeof(T)), Members = members, Criteria = criteria };
            foreach (var op in SecurityOperations.Split(operations)) p.SetState(op, state);
            return p;
        }
        public static PermissionPolicyNavigationPermissionObject AddNavigationPermission(this PermissionPolicyRole role, string itemPath, SecurityPermissionState? state) =>
            new PermissionPolicyNavigationPermissionObject(role.Session) { Role = role, ItemPath = itemPath, NavigateState = state };
    }
}
namespace DevExpress.ExpressApp.Security.Adapters {
    public enum ReloadPermissionStrategy { NoCache, CacheOnFirstAccess, SaveCurrent }
    /// <summary>
    /// Both overloads have empty bodies in this stub, unlike XAF, where enabling security adapters
    /// changes how permissions are evaluated for XPO data.
    /// </summary>
    public static class SecurityAdapterHelper { public static void Enable() { } public static void Enable(ReloadPermissionStrategy strategy) { } }
}
namespace DevExpress.ExpressApp.Security.Strategy { class NamespaceToken { } }
namespace DevExpress.Persistent.BaseImpl.PermissionPolicy {
    /// <summary>Allow/Deny per operation (null: not set).</summary>
    public abstract class PermissionPolicyStatesObject : BaseObject {
        SecurityPermissionState? read, write, create, delete, navigate;
        protected PermissionPolicyStatesObject(Session session) : base(session) { }
        public SecurityPermissionState? ReadState { get => read; set => SetPropertyValue(nameof(ReadState), ref read, value); }
        public SecurityPermissionState? WriteState { get => write; set => SetPropertyValue(nameof(WriteState), ref write, value); }
        public SecurityPermissionState? CreateState { get => create; set => SetPropertyValue(nameof(CreateState), ref create, value); }
        public SecurityPermissionState? DeleteState { get => delete; set => SetPropertyValue(nameof(DeleteState), ref delete, value); }
        public SecurityPermissionState? NavigateState { get => navigate; set => SetPropertyValue(nameof(NavigateState), ref navigate, value); }
        public SecurityPermissionState? GetState(string operation) {
            switch (operation) { case "Read": return ReadState; case "Write": return WriteState; case "Create": return CreateState; case "Delete": return DeleteState; case "Navigate": return NavigateState; default: return null; }
        }
        public void SetState(string operation, SecurityPermissionState? state) {
            switch (operation) {
                case "Read": ReadState = state; break; case "Write": WriteState = state; break; case "Create": CreateState = state; break;
                case "Delete": DeleteState = state; break; case "Navigate": NavigateState = state; break;
                default: throw new ArgumentException("Unknown security operation '" + operation + "'.");
            }
        }
    }
    public class PermissionPolicyTypePermissionObject : PermissionPolicyStatesObject {
        PermissionPolicyRole role; string targetTypeFullName;
        public PermissionPolicyTypePermissionObject(Session session) : base(session) { }
        public PermissionPolicyRole Role { get => role; set => SetPropertyValue(nameof(Role), ref role, value); }
        public string TargetTypeFullName { get => targetTypeFullName; set => SetPropertyValue(nameof(TargetTypeFullName), ref targetTypeFullName, value); }
        public Type TargetType { get => targetTypeFullName == null ? null : ExpressApp.XafTypesInfo.Instance.FindTypeInfo(targetTypeFullName)?.Type; set => TargetTypeFullName = value?.FullName; }
    }
    public class PermissionPolicyObjectPermissionsObject : PermissionPolicyStatesObject {
        PermissionPolicyTypePermissionObject typePermission; string criteria;
        public PermissionPolicyObjectPermissionsObject(Session session) : base(session) { }
        public PermissionPolicyTypePermissionObject TypePermissionObject { get => typePermission; set => SetPropertyValue(nameof(TypePermissionObject), ref typePermission, value); }
        [Size(SizeAttribute.Unlimited)] public string Criteria { get => criteria; set => SetPropertyValue(nameof(Criteria), ref criteria, value); }
    }
    public class PermissionPolicyMemberPermissionsObject : PermissionPolicyStatesObject {
        PermissionPolicyTypePermissionObject typePermission; string members, criteria;
        public PermissionPolicyMemberPermissionsObject(Session session) : base(session) { }
        public PermissionPolicyTypePermissionObject TypePermissionObject { get => typePermission; set => SetPropertyValue(nameof(TypePermissionObject), ref typePermission, value); }
        public string Members { get => members; set => SetPropertyValue(nameof(Members), ref members, value); }
        [Size(SizeAttribute.Unlimited)] public string Criteria { get => criteria; set => SetPropertyValue(nameof(Criteria), ref criteria, value); }
    }
    public class PermissionPolicyNavigationPermissionObject : PermissionPolicyStatesObject {
        PermissionPolicyRole role; string itemPath;
        public PermissionPolicyNavigationPermissionObject(Session session) : base(session) { }
        public PermissionPolicyRole Role { get => role; set => SetPropertyValue(nameof(Role), ref role, value); }
        public string ItemPath { get => itemPath; set => SetPropertyValue(nameof(ItemPath), ref itemPath, value); }
    }
}
