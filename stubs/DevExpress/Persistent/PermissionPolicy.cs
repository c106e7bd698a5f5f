// Stand-in for XAF's permission-policy user and role classes (the base of the program's Employee and EmployeeRole).
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using DevExpress.ExpressApp.Security;
using DevExpress.Persistent.Base;
using DevExpress.Xpo;

namespace DevExpress.Persistent.Base {
    /// <summary>Salted SHA-256 password hashes.</summary>
    public static class PasswordCryptographer {
        /// <summary>
        /// Neither flag is read by Hash in this stub, so every hash is salted SHA-256. In XAF these
        /// flags choose the hashing algorithm.
        /// </summary>
        public static bool EnableRfc2898 { get; set; }
        public static bool SupportLegacySha512 { get; set; }
        public static string HashPasswordDelegate(string password) {
            var salt = Guid.NewGuid().ToString("N").Substring(0, 16);
            return salt + "$" + Hash(salt, password);
        }
        public static bool VerifyHashedPasswordDelegate(string saltedHash, string password) {
            if (string.IsNullOrEmpty(saltedHash)) return string.IsNullOrEmpty(password);
            var i = saltedHash.IndexOf('$');
            return i > 0 && Hash(saltedHash.Substring(0, i), password) == saltedHash.Substring(i + 1);
        }
        static string Hash(string salt, string password) {
            using (var sha = SHA256.Create()) return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(salt + (password ?? ""))));
        }
    }
}
namespace DevExpress.Persistent.BaseImpl.PermissionPolicy {
    public class PermissionPolicyUser : BaseObject, ISecurityUserWithRoles, IAuthenticationStandardUser {
        string userName, storedPassword; bool isActive = true, changePasswordOnFirstLogon;
        public PermissionPolicyUser(Session session) : base(session) { }
        public string UserName { get => userName; set => SetPropertyValue(nameof(UserName), ref userName, value); }
        public bool IsActive { get => isActive; set => SetPropertyValue(nameof(IsActive), ref isActive, value); }
        public bool ChangePasswordOnFirstLogon { get => changePasswordOnFirstLogon; set => SetPropertyValue(nameof(ChangePasswordOnFirstLogon), ref changePasswordOnFirstLogon, value); }
        public string StoredPassword { get => storedPassword; set => SetPropertyValue(nameof(StoredPassword), ref storedPassword, value); }
        /// <summary>
        /// Returns a new empty list on every call in this stub. XAF's user keeps its roles in an
        /// associated collection.
        /// </summary>
        public virtual IList<ISecurityRole> Roles => new List<ISecurityRole>();
        public void SetPassword(string password) { StoredPassword = PasswordCryptographer.HashPasswordDelegate(password); }
        public bool ComparePassword(string password) => PasswordCryptographer.VerifyHashedPasswordDelegate(StoredPassword, password);
    }
    public class PermissionPolicyRole : BaseObject, ISecurityRole {
        string name; bool isAdministrative, canEditModel; SecurityPermissionPolicy permissionPolicy;
        public PermissionPolicyRole(Session session) : base(session) { }
        public string Name { get => name; set => SetPropertyValue(nameof(Name), ref name, value); }
        public bool IsAdministrative { get => isAdministrative; set => SetPropertyValue(nameof(IsAdministrative), ref isAdministrative, value); }
        public bool CanEditModel { get => canEditModel; set => SetPropertyValue(nameof(CanEditModel), ref canEditModel, value); }
        public SecurityPermissionPolicy PermissionPolicy { get => permissionPolicy; set => SetPropertyValue(nameof(PermissionPolicy), ref permissionPolicy, value); }
    }
}
