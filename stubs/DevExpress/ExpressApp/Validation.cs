// Stand-in for XAF's validation: the rules declared on business classes, checked when a root view's object space is saved (Save context) or deletes (Delete context).
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Validation;

namespace DevExpress.Persistent.Validation {
    public class RuleSetValidationResultItem {
        public RuleSetValidationResultItem(RuleBaseAttribute rule, object target, string message) { Rule = rule; Target = target; ErrorMessage = message; }
        public RuleBaseAttribute Rule { get; } public object Target { get; } public string ErrorMessage { get; }
        public override string ToString() => ErrorMessage;
    }
    public class ValidationException : Exception {
        public ValidationException(IList<RuleSetValidationResultItem> results)
            : base("Data Validation Error: Please check the following items:" + string.Concat(results.Select(r => Environment.NewLine + " - " + CaptionHelper.GetClassCaption(r.Target.GetType()) + ": " + r.ErrorMessage))) { Results = results; }
        public IList<RuleSetValidationResultItem> Results { get; }
    }
    public static class Validator { public static RuleSet RuleSet { get; } = new RuleSet(); }
    /// <summary>
    /// Checks the rules of a context: RuleRequiredField (not null, empty or blank), RuleUniqueValue (no other object of
    /// the type in the object space, committed or not, has the value), RuleCriteria (TargetCriteria selects the objects;
    /// SkipNullOrEmptyValues skips an object whose criteria members are empty), RuleFromBoolProperty (the property is
    /// true), RuleObjectExists (another object fits the criteria; InvertResult: none does).
    /// </summary>
    public class RuleSet {
        static readonly ConcurrentDictionary<Type, List<(RuleBaseAttribute rule, PropertyInfo prop)>> rules = new ConcurrentDictionary<Type, List<(RuleBaseAttribute rule, PropertyInfo prop)>>();
        static List<(RuleBaseAttribute rule, PropertyInfo prop)> RulesOf(Type t) => rules.GetOrAdd(t, x => x.GetCustomAttributes(typeof(RuleBaseAttribute), true).Select(a => ((RuleBaseAttribute)a, (PropertyInfo)null))
            .Concat(x.GetProperties(BindingFlags.Public | BindingFlags.Instance).SelectMany(p => p.GetCustomAttributes(typeof(RuleBaseAttribute), true).Select(a => ((RuleBaseAttribute)a, p)))).ToList());
        public IList<RuleSetValidationResultItem> Validate(IObjectSpace objectSpace, object target, DefaultContexts context) =>
            RulesOf(target.GetType()).Where(r => r.rule.TargetContextIDs == context).Select(r => Check(objectSpace, target, r.rule, r.prop)).Where(r => r != null).ToList();
        public IList<RuleSetValidationResultItem> ValidateAll(IObjectSpace objectSpace, IEnumerable targets, DefaultContexts context) =>
            targets.Cast<object>().SelectMany(t => Validate(objectSpace, t, context)).ToList();
        /// <summary>Throws a ValidationException listing the broken rules, if any.</summary>
        public void ValidateAllTargets(IObjectSpace objectSpace, IEnumerable targets, DefaultContexts context) {
            var broken = ValidateAll(objectSpace, targets, context);
            if (broken.Count > 0) throw new ValidationException(broken);
        }
        static bool IsEmpty(object v) => v == null || v is string s && string.IsNullOrWhiteSpace(s) || v is DateTime d && d == DateTime.MinValue || v is Guid g && g == Guid.Empty;
        static IEnumerable<object> Others(IObjectSpace os, object target, CriteriaOperator criteria) =>
            os.GetObjects(target.GetType(), criteria).Cast<object>().Where(o => !ReferenceEquals(o, target) && !os.IsDeletedObject(o));
        static IEnumerable<string> Members(CriteriaOperator c) {
            if (c is OperandProperty p) return new[] { p.PropertyName };
            if (c == null || c is AggregateOperand) return Enumerable.Empty<string>();
            return c.GetType().GetProperties().Select(pi => pi.GetValue(c)).SelectMany(v => v is CriteriaOperator o ? Members(o) : v is IEnumerable<CriteriaOperator> l ? l.SelectMany(Members) : Enumerable.Empty<string>());
        }
        static RuleSetValidationResultItem Check(IObjectSpace os, object target, RuleBaseAttribute rule, PropertyInfo prop) {
            if (!string.IsNullOrEmpty(rule.TargetCriteria) && !CriteriaEvaluator.Fit(CriteriaOperator.Parse(rule.TargetCriteria), target)) return null;
            var caption = prop == null ? CaptionHelper.GetClassCaption(target.GetType()) : CaptionHelper.GetMemberCaption(target.GetType(), prop.Name);
            var value = prop?.GetValue(target);
            bool ok; string message;
            switch (rule) {
                case RuleRequiredFieldAttribute _: ok = !IsEmpty(value); message = "\"{TargetPropertyName}\" must not be empty."; break;
                case RuleUniqueValueAttribute _:
                    ok = IsEmpty(value) && rule.SkipNullOrEmptyValues || !Others(os, target, new BinaryOperator(prop.Name, value)).Any();
                    message = "\"{TargetPropertyName}\" must be unique."; break;
                case RuleFromBoolPropertyAttribute _: ok = value is bool b && b; message = "\"{TargetPropertyName}\" must be true."; break;
                case RuleCriteriaAttribute c:
                    var criteria = CriteriaOperator.Parse(c.Criteria);
                    if (c.SkipNullOrEmptyValues && Members(criteria).Any(m => IsEmpty(CriteriaEvaluator.GetValue(target, m)))) return null;
                    ok = CriteriaEvaluator.Fit(criteria, target); message = "\"{TargetObject}\" must satisfy the rule \"" + c.Criteria + "\"."; break;
                case RuleObjectExistsAttribute x:
                    var exists = Others(os, target, CriteriaOperator.Parse(x.Criteria)).Any();
                    ok = x.InvertResult ? !exists : exists;
                    message = x.InvertResult ? "Another \"{TargetObject}\" already exists." : "No object fits \"" + x.Criteria + "\"."; break;
                // Any other rule kind, such as RuleRange or RuleRegularExpression, is never
                // checked in this stub and yields no error, while XAF validates those rules too.
                default: return null;
            }
            return ok ? null : new RuleSetValidationResultItem(rule, target,
                (rule.CustomMessageTemplate ?? message).Replace("{TargetPropertyName}", caption).Replace("{TargetObject}", CaptionHelper.GetClassCaption(target.GetType())));
        }
    }
}
namespace DevExpress.ExpressApp.Validation {
    /// <summary>Validates what a root view's object space is about to commit: Save rules on the changed objects, Delete rules on the deleted ones.</summary>
    public class PersistenceValidationController : ViewController {
        IObjectSpace subscribed;
        protected override void OnActivated() {
            base.OnActivated();
            if (View.IsRoot && View.ObjectSpace != null) { subscribed = View.ObjectSpace; subscribed.Committing += OnCommitting; }
        }
        protected override void OnDeactivated() { if (subscribed != null) subscribed.Committing -= OnCommitting; subscribed = null; base.OnDeactivated(); }
        void OnCommitting(object sender, CancelEventArgs e) {
            var os = (IObjectSpace)sender;
            var changed = os.ModifiedObjects.Cast<object>().ToList();
            var broken = Validator.RuleSet.ValidateAll(os, changed.Where(o => !os.IsDeletedObject(o)), DefaultContexts.Save)
                .Concat(Validator.RuleSet.ValidateAll(os, changed.Where(os.IsDeletedObject), DefaultContexts.Delete)).ToList();
            if (broken.Count > 0) throw new ValidationException(broken);
        }
    }
}
