// Stand-in for XAF's security system: the current user and the user and role contracts.
using System;
using System.Collections.Generic;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp.Security {
    public interface ISecurityUser { string UserName { get; } bool IsActive { get; } }
    public interface ISecurityRole { string Name { get; } }
    public interface ISecurityUserWithRoles : ISecurityUser { IList<ISecurityRole> Roles { get; } }
    public interface IAuthenticationStandardUser : ISecurityUser { bool ChangePasswordOnFirstLogon { get; set; } bool ComparePassword(string password); void SetPassword(string password); }
}
namespace DevExpress.ExpressApp {
    public interface ISecurityStrategyBase { object User { get; } object UserId { get; } string UserName { get; } }
    public static class SecuritySystem {
        sealed class CurrentUserIdFunction : ICustomFunctionOperator {
            public string Name => "CurrentUserId";
            public object Evaluate(params object[] operands) => CurrentUserId;
            public Type ResultType(params Type[] operands) => typeof(object);
        }
        static SecuritySystem() { CustomFunctionOperatorHelper.Register(new CurrentUserIdFunction()); }
        public static ISecurityStrategyBase Instance { get; private set; }
        public static void SetInstance(ISecurityStrategyBase security) { Instance = security; }
        public static object CurrentUser => Instance?.User;
        public static object CurrentUserId => Instance?.UserId;
        public static string CurrentUserName => Instance?.UserName;
    }
}
