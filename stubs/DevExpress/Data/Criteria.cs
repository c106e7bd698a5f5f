// Stand-in for DevExpress.Data.Filtering: the criteria language (parser, operators, in-memory evaluation).
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Text;

namespace DevExpress.Data.Filtering {
    /// <summary>
    /// The Like and bitwise And, Or and Xor members of DevExpress's BinaryOperatorType are missing
    /// from this stub's enum.
    /// </summary>
    public enum BinaryOperatorType { Equal, NotEqual, Greater, Less, LessOrEqual, GreaterOrEqual, Plus, Minus, Multiply, Divide, Modulo }
    /// <summary>
    /// DevExpress's UnaryOperatorType also has BitwiseNot, which this stub lacks.
    /// </summary>
    public enum UnaryOperatorType { Not, Minus, Plus, IsNull }
    public enum GroupOperatorType { And, Or }
    /// <summary>
    /// DevExpress's Aggregate also has Single, which this stub lacks.
    /// </summary>
    public enum Aggregate { Exists, Count, Max, Min, Avg, Sum }
    public class CriteriaParserException : Exception { public CriteriaParserException(string message) : base(message) { } }

    public abstract class CriteriaOperator {
        /// <summary>Parses a criteria or expression string; positional ? take the parameters in order. "" or null gives null.</summary>
        public static CriteriaOperator Parse(string criteria, params object[] parameters) =>
            string.IsNullOrWhiteSpace(criteria) ? null : new CriteriaParser(criteria, parameters).ParseAll();
        public static CriteriaOperator And(params CriteriaOperator[] operands) => GroupOperator.Combine(GroupOperatorType.And, operands);
        public static CriteriaOperator Or(params CriteriaOperator[] operands) => GroupOperator.Combine(GroupOperatorType.Or, operands);
        public static string ToString(CriteriaOperator op) => op?.ToString() ?? "";
        internal static string Wrap(CriteriaOperator op) => op is BinaryOperator || op is GroupOperator || op is UnaryOperator ? "(" + op + ")" : op?.ToString() ?? "null";
    }
    public class OperandValue : CriteriaOperator {
        public OperandValue() { }
        public OperandValue(object value) { Value = value; }
        public object Value { get; set; }
        public override string ToString() => Lit(Value);
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        internal static string Lit(object v) {
            switch (v) {
                case null: return "null";
                case string s: return "'" + s.Replace("'", "''") + "'";
                case bool b: return b ? "True" : "False";
                case Enum e: return Convert.ToInt64(e, Inv).ToString(Inv);
                case long l: return l.ToString(Inv) + "L";
                case decimal m: return m.ToString(Inv) + "m";
                case float f: return f.ToString("R", Inv) + "f";
                case double d: var t = d.ToString("R", Inv); return t.IndexOfAny(new[] { '.', 'E', 'N', 'I' }) < 0 ? t + ".0" : t;
                case DateTime dt: return "#" + dt.ToString(dt.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss.FFFFFFF", Inv).TrimEnd('.') + "#";
                case Guid g: return "{" + g + "}";
                case IConvertible c when c.GetTypeCode() >= TypeCode.SByte && c.GetTypeCode() <= TypeCode.UInt64: return c.ToString(Inv);
                default: return "?";
            }
        }
    }
    /// <summary>A named parameter (?Name); its Value is used unless the evaluation is given a parameter resolver.</summary>
    public static class CriteriaParameters {
        /// <summary>Sets the value of every named ?parameter, and of every '@This.&lt;path&gt;' text of a lookup's criteria, in the tree from the resolver.</summary>
        public static CriteriaOperator Bind(CriteriaOperator op, Func<string, object> parameters) {
            switch (op) {
                case OperandParameter p when parameters != null && !string.IsNullOrEmpty(p.Name): p.Value = parameters(p.Name); break;
                case OperandValue v when parameters != null && !(v is OperandParameter) && v.Value is string s && s.StartsWith("@This."): v.Value = parameters(s); break;
                case BinaryOperator b: Bind(b.LeftOperand, parameters); Bind(b.RightOperand, parameters); break;
                case UnaryOperator u: Bind(u.Operand, parameters); break;
                case GroupOperator g: foreach (var o in g.Operands) Bind(o, parameters); break;
                case FunctionOperator f: foreach (var o in f.Operands) Bind(o, parameters); break;
                case AggregateOperand a: Bind(a.Condition, parameters); Bind(a.AggregatedExpression, parameters); break;
            }
            return op;
        }
    }
    public class OperandParameter : OperandValue {
        public OperandParameter() { }
        public OperandParameter(string name, object value = null) : base(value) { Name = name; }
        public string Name { get; set; }
        public override string ToString() => "?" + Name;
    }
    public class OperandProperty : CriteriaOperator {
        public OperandProperty() { }
        public OperandProperty(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        public override string ToString() => "[" + PropertyName + "]";
    }
    public class BinaryOperator : CriteriaOperator {
        static readonly string[] Syms = { "=", "<>", ">", "<", "<=", ">=", "+", "-", "*", "/", "%" };
        public BinaryOperator() { }
        public BinaryOperator(string propertyName, object value) : this(propertyName, value, BinaryOperatorType.Equal) { }
        public BinaryOperator(string propertyName, object value, BinaryOperatorType type) : this(new OperandProperty(propertyName), new OperandValue(value), type) { }
        public BinaryOperator(CriteriaOperator left, CriteriaOperator right, BinaryOperatorType type) { LeftOperand = left; RightOperand = right; OperatorType = type; }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperator RightOperand { get; set; }
        public BinaryOperatorType OperatorType { get; set; }
        public override string ToString() => Wrap(LeftOperand) + " " + Syms[(int)OperatorType] + " " + Wrap(RightOperand);
    }
    public class UnaryOperator : CriteriaOperator {
        public UnaryOperator() { }
        public UnaryOperator(UnaryOperatorType type, CriteriaOperator operand) { OperatorType = type; Operand = operand; }
        public UnaryOperator(UnaryOperatorType type, string propertyName) : this(type, new OperandProperty(propertyName)) { }
        public UnaryOperatorType OperatorType { get; set; }
        public CriteriaOperator Operand { get; set; }
        public override string ToString() {
            switch (OperatorType) {
                case UnaryOperatorType.IsNull: return Wrap(Operand) + " Is Null";
                case UnaryOperatorType.Minus: return "-" + Wrap(Operand);
                case UnaryOperatorType.Plus: return "+" + Wrap(Operand);
                default: return Operand is UnaryOperator u && u.OperatorType == UnaryOperatorType.IsNull ? Wrap(u.Operand) + " Is Not Null" : "Not " + Wrap(Operand);
            }
        }
    }
    public class GroupOperator : CriteriaOperator {
        public GroupOperator() { }
        public GroupOperator(params CriteriaOperator[] operands) : this(GroupOperatorType.And, operands) { }
        public GroupOperator(GroupOperatorType type, params CriteriaOperator[] operands) : this(type, (IEnumerable<CriteriaOperator>)operands) { }
        public GroupOperator(GroupOperatorType type, IEnumerable<CriteriaOperator> operands) { OperatorType = type; foreach (var o in operands ?? Enumerable.Empty<CriteriaOperator>()) Operands.Add(o); }
        public GroupOperatorType OperatorType { get; set; }
        public IList<CriteriaOperator> Operands { get; } = new List<CriteriaOperator>();
        /// <summary>Skips null operands and flattens groups of the same type; none gives null, one gives itself.</summary>
        public static CriteriaOperator Combine(GroupOperatorType type, IEnumerable<CriteriaOperator> operands) {
            var l = (operands ?? Enumerable.Empty<CriteriaOperator>()).Where(o => o != null)
                .SelectMany(o => o is GroupOperator g && g.OperatorType == type ? g.Operands.Where(x => x != null) : new[] { o }).ToList();
            return l.Count == 0 ? null : l.Count == 1 ? l[0] : new GroupOperator(type, l);
        }
        public override string ToString() {
            var ops = Operands.Where(o => o != null).Select(o => o is GroupOperator ? "(" + o + ")" : o.ToString()).ToList();
            return ops.Count == 0 ? (OperatorType == GroupOperatorType.And ? "True" : "False") : string.Join(OperatorType == GroupOperatorType.And ? " And " : " Or ", ops);
        }
    }
    /// <summary>A function call; Name is matched case-insensitively (built-ins, then registered custom functions).</summary>
    public class FunctionOperator : CriteriaOperator {
        public FunctionOperator() { }
        public FunctionOperator(string name, params CriteriaOperator[] operands) : this(name, (IEnumerable<CriteriaOperator>)operands) { }
        public FunctionOperator(string name, IEnumerable<CriteriaOperator> operands) { Name = name; Operands.AddRange(operands ?? Enumerable.Empty<CriteriaOperator>()); }
        public string Name { get; set; }
        public List<CriteriaOperator> Operands { get; } = new List<CriteriaOperator>();
        public override string ToString() => Name + "(" + string.Join(", ", Operands.Select(o => o?.ToString() ?? "null")) + ")";
    }
    /// <summary>Coll[Condition].Type(Expr); a null or "" collection means the evaluation's own row set (SUM(x), [][c].SUM(x)).</summary>
    public class AggregateOperand : CriteriaOperator {
        public AggregateOperand() { }
        public AggregateOperand(OperandProperty collectionProperty, CriteriaOperator aggregatedExpression, Aggregate type, CriteriaOperator condition) {
            CollectionProperty = collectionProperty; AggregatedExpression = aggregatedExpression; AggregateType = type; Condition = condition;
        }
        public AggregateOperand(string collectionProperty, CriteriaOperator aggregatedExpression, Aggregate type, CriteriaOperator condition = null)
            : this(collectionProperty == null ? null : new OperandProperty(collectionProperty), aggregatedExpression, type, condition) { }
        public OperandProperty CollectionProperty { get; set; }
        public CriteriaOperator AggregatedExpression { get; set; }
        public Aggregate AggregateType { get; set; }
        public CriteriaOperator Condition { get; set; }
        public bool IsTopLevel => string.IsNullOrEmpty(CollectionProperty?.PropertyName);
        public override string ToString() {
            var call = AggregateType + "(" + AggregatedExpression + ")";
            return CollectionProperty == null && Condition == null ? call : (CollectionProperty?.ToString() ?? "[]") + (Condition == null ? "" : "[" + Condition + "]") + "." + call;
        }
    }
    public interface ICustomFunctionOperator {
        string Name { get; }
        object Evaluate(params object[] operands);
        Type ResultType(params Type[] operands);
    }
    public static class CustomFunctionOperatorHelper {
        static readonly ConcurrentDictionary<string, ICustomFunctionOperator> fns = new ConcurrentDictionary<string, ICustomFunctionOperator>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Registers (or replaces, by Name) a custom function.</summary>
        public static void Register(ICustomFunctionOperator op) => fns[op.Name] = op;
        public static bool Unregister(string name) => fns.TryRemove(name, out _);
        public static ICustomFunctionOperator GetCustomFunction(string name) => name != null && fns.TryGetValue(name, out var f) ? f : null;
    }

    sealed class CriteriaParser {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static readonly string[] CmpOps = { "==", "<>", "!=", "<=", ">=", "=", "<", ">" };
        static readonly BinaryOperatorType[] CmpTypes = { BinaryOperatorType.Equal, BinaryOperatorType.NotEqual, BinaryOperatorType.NotEqual,
            BinaryOperatorType.LessOrEqual, BinaryOperatorType.GreaterOrEqual, BinaryOperatorType.Equal, BinaryOperatorType.Less, BinaryOperatorType.Greater };
        readonly string s; readonly object[] args; int p, ai;
        public CriteriaParser(string text, object[] parameters) { s = text; args = parameters ?? new object[0]; }
        public CriteriaOperator ParseAll() { var r = Or(); if (C != '\0') throw Fail("unexpected '" + s[p] + "'"); return r; }
        Exception Fail(string m) => new CriteriaParserException(m + " at " + p + " in: " + s);
        void Ws() { while (p < s.Length && char.IsWhiteSpace(s[p])) p++; }
        char C { get { Ws(); return p < s.Length ? s[p] : '\0'; } }
        static bool Id(char c) => char.IsLetterOrDigit(c) || c == '_';
        bool Eat(string t) { Ws(); if (string.CompareOrdinal(s, p, t, 0, t.Length) != 0) return false; p += t.Length; return true; }
        void Need(string t) { if (!Eat(t)) throw Fail("expected '" + t + "'"); }
        bool Kw(string w) {
            Ws();
            if (p + w.Length > s.Length || string.Compare(s, p, w, 0, w.Length, StringComparison.OrdinalIgnoreCase) != 0 || p + w.Length < s.Length && Id(s[p + w.Length])) return false;
            p += w.Length; return true;
        }
        static bool IsAgg(string n, out Aggregate a) { a = 0; return n.Length > 0 && char.IsLetter(n[0]) && Enum.TryParse(n, true, out a); }
        CriteriaOperator Or() { var l = And(); while (Kw("or") || Eat("||")) l = CriteriaOperator.Or(l, And()); return l; }
        CriteriaOperator And() { var l = Not(); while (Kw("and") || Eat("&&")) l = CriteriaOperator.And(l, Not()); return l; }
        CriteriaOperator Not() => Kw("not") ? new UnaryOperator(UnaryOperatorType.Not, Not()) : Cmp();
        CriteriaOperator Cmp() {
            var l = Add();
            if (Kw("is")) {
                var not = Kw("not"); if (!Kw("null")) throw Fail("expected Null");
                var u = new UnaryOperator(UnaryOperatorType.IsNull, l);
                return not ? new UnaryOperator(UnaryOperatorType.Not, u) : u;
            }
            // This stub has no In or Between operator, whereas DevExpress's parser builds
            // InOperator and BetweenOperator from them. Text such as "[A] In (1, 2)" stops here
            // after [A], and ParseAll then throws for the unexpected 'I'.
            for (int i = 0; i < CmpOps.Length; i++) if (Eat(CmpOps[i])) return new BinaryOperator(l, Add(), CmpTypes[i]);
            return l;
        }
        CriteriaOperator Add() {
            for (var l = Mul(); ; )
                if (Eat("+")) l = new BinaryOperator(l, Mul(), BinaryOperatorType.Plus);
                else if (Eat("-")) l = new BinaryOperator(l, Mul(), BinaryOperatorType.Minus);
                else return l;
        }
        CriteriaOperator Mul() {
            for (var l = Un(); ; )
                if (Eat("*")) l = new BinaryOperator(l, Un(), BinaryOperatorType.Multiply);
                else if (Eat("/")) l = new BinaryOperator(l, Un(), BinaryOperatorType.Divide);
                else if (Eat("%")) l = new BinaryOperator(l, Un(), BinaryOperatorType.Modulo);
                else return l;
        }
        CriteriaOperator Un() => Eat("-") ? new UnaryOperator(UnaryOperatorType.Minus, Un()) : Eat("+") ? Un() : Prim();
        CriteriaOperator Prim() {
            char c = C;
            if (c == '(') { p++; var e = Or(); Need(")"); return e; }
            if (c == '\'') {
                var sb = new StringBuilder();
                for (p++; ; p++) {
                    if (p >= s.Length) throw Fail("unterminated string");
                    if (s[p] == '\'') { if (p + 1 < s.Length && s[p + 1] == '\'') p++; else { p++; break; } }
                    sb.Append(s[p]);
                }
                return new OperandValue(sb.ToString());
            }
            if (c == '#' || c == '{') {
                var e = s.IndexOf(c == '#' ? '#' : '}', p + 1); if (e < 0) throw Fail("unterminated literal");
                var t = s.Substring(p + 1, e - p - 1); p = e + 1;
                return new OperandValue(c == '#' ? (object)DateTime.Parse(t, Inv) : Guid.Parse(t));
            }
            if (char.IsDigit(c) || c == '.' && p + 1 < s.Length && char.IsDigit(s[p + 1])) return Num();
            if (c == '?') {
                p++;
                if (p < s.Length && Id(s[p])) return new OperandParameter(Name());
                return new OperandValue(ai < args.Length ? args[ai++] : null);
            }
            if (c == '[') return Tail(Bracket());
            if (!Id(c)) throw Fail(c == '\0' ? "unexpected end" : "unexpected '" + c + "'");
            var n = Name();
            if (n.Equals("true", StringComparison.OrdinalIgnoreCase)) return new OperandValue(true);
            if (n.Equals("false", StringComparison.OrdinalIgnoreCase)) return new OperandValue(false);
            if (n.Equals("null", StringComparison.OrdinalIgnoreCase)) return new OperandValue(null);
            if (C == '(') { var a = Args(); return IsAgg(n, out var g) ? (CriteriaOperator)new AggregateOperand((OperandProperty)null, a.FirstOrDefault(), g, null) : new FunctionOperator(n, a); }
            return Tail(n);
        }
        CriteriaOperator Num() {
            int st = p; while (p < s.Length && (char.IsDigit(s[p]) || s[p] == '.')) p++;
            var t = s.Substring(st, p - st);
            char sf = p < s.Length ? char.ToLowerInvariant(s[p]) : '\0';
            if ("mdfl".IndexOf(sf) >= 0 && !(p + 1 < s.Length && Id(s[p + 1]))) p++; else sf = '\0';
            object v = sf == 'm' ? decimal.Parse(t, Inv) : sf == 'f' ? float.Parse(t, Inv) : sf == 'l' ? long.Parse(t, Inv)
                : sf == 'd' || t.Contains(".") ? double.Parse(t, Inv) : int.TryParse(t, NumberStyles.None, Inv, out var i) ? i
                : long.TryParse(t, NumberStyles.None, Inv, out var l) ? l : (object)decimal.Parse(t, Inv);
            return new OperandValue(v);
        }
        string Name() { int st = p; while (p < s.Length && Id(s[p])) p++; return s.Substring(st, p - st); }
        string Bracket() {
            var e = s.IndexOf(']', ++p); if (e < 0) throw Fail("unterminated [");
            var n = s.Substring(p, e - p).Trim(); p = e + 1; return n;
        }
        List<CriteriaOperator> Args() {
            Need("("); var l = new List<CriteriaOperator>();
            if (!Eat(")")) { do l.Add(Or()); while (Eat(",")); Need(")"); }
            return l;
        }
        // After a member: .Member, .[Member], .Agg(...), [cond] with an optional .Agg(...) (Exists without one)
        CriteriaOperator Tail(string path) {
            for (; ; ) {
                if (Eat(".")) {
                    if (C == '[') { path = Join(path, Bracket()); continue; }
                    if (!Id(C)) throw Fail("expected member");
                    var n = Name();
                    if (C == '(' && IsAgg(n, out var g)) return Agg(path, null, g);
                    path = Join(path, n); continue;
                }
                if (C != '[') return new OperandProperty(path);
                p++;
                var cond = C == ']' ? null : Or(); Need("]");
                if (!Eat(".")) return new AggregateOperand(path, null, Aggregate.Exists, cond);
                var an = Name();
                if (C == '(' && IsAgg(an, out var ag)) return Agg(path, cond, ag);
                throw Fail("expected aggregate");
            }
        }
        CriteriaOperator Agg(string path, CriteriaOperator cond, Aggregate g) => new AggregateOperand(path, Args().FirstOrDefault(), g, cond);
        static string Join(string a, string b) => a.Length == 0 ? b : a + "." + b;
    }

    /// <summary>Evaluates criteria on objects in memory: members are read by reflection (public properties, then fields).</summary>
    public static class CriteriaEvaluator {
        /// <summary>Tried first for every member segment; return found=false to fall back to reflection.</summary>
        public static Func<object, string, (bool found, object value)> MemberResolver;
        /// <summary>Value of an expression for one object.</summary>
        public static object Evaluate(CriteriaOperator op, object target) => new Ev(null, null).E(op, target);
        /// <summary>As Evaluate; named ?parameters come from the resolver, top-level aggregates run over rows.</summary>
        public static object Evaluate(CriteriaOperator op, object target, Func<string, object> parameters, IEnumerable rows = null) => new Ev(parameters, rows).E(op, target);
        /// <summary>Whether the object fits a criterion; a null criterion fits everything, a null result does not fit.</summary>
        public static bool Fit(CriteriaOperator op, object target) => Fit(op, target, null);
        public static bool Fit(CriteriaOperator op, object target, Func<string, object> parameters, IEnumerable rows = null) =>
            op == null || Ev.True(Evaluate(op, target, parameters, rows));
        /// <summary>A top-level aggregate (SUM(x), Max(x), Count()) over a set of objects.</summary>
        public static object EvaluateOver(CriteriaOperator op, IEnumerable objects) => new Ev(null, objects).E(op, null);
        public static object EvaluateOver(CriteriaOperator op, IEnumerable objects, Func<string, object> parameters) => new Ev(parameters, objects).E(op, null);
        /// <summary>Value of a dotted member path; a null on the way gives null.</summary>
        public static object GetValue(object target, string path) {
            if (string.IsNullOrEmpty(path)) return target;
            foreach (var seg in path.Split('.')) { if (target == null) return null; target = Member(target, seg); }
            return target;
        }
        static readonly ConcurrentDictionary<(Type, string), Func<object, object>> members = new ConcurrentDictionary<(Type, string), Func<object, object>>();
        static object Member(object o, string n) {
            var r = MemberResolver?.Invoke(o, n);
            if (r?.found == true) return r.Value.value;
            if (o is IDictionary<string, object> d) return d.TryGetValue(n, out var v) ? v : null;
            return members.GetOrAdd((o.GetType(), n), Find)(o);
        }
        static Func<object, object> Find((Type t, string n) k) {
            const BindingFlags F = BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly;
            foreach (var cmp in new[] { StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase }) {
                for (var b = k.t; b != null; b = b.BaseType) {
                    var pi = b.GetProperties(F).FirstOrDefault(x => x.Name.Equals(k.n, cmp) && x.GetIndexParameters().Length == 0 && x.GetGetMethod() != null);
                    if (pi != null) return o => {
                        try { return pi.GetValue(o); }
                        catch (TargetInvocationException e) when (e.InnerException != null) { ExceptionDispatchInfo.Capture(e.InnerException).Throw(); throw; }
                    };
                }
                for (var b = k.t; b != null; b = b.BaseType) {
                    var fi = b.GetFields(F | BindingFlags.NonPublic).FirstOrDefault(x => x.Name.Equals(k.n, cmp));
                    if (fi != null) return fi.GetValue;
                }
            }
            throw new InvalidOperationException("Member '" + k.n + "' not found on " + k.t.FullName);
        }

        sealed class Ev {
            static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
            readonly Func<string, object> ps; readonly IEnumerable rows;
            public Ev(Func<string, object> parameters, IEnumerable rows) { ps = parameters; this.rows = rows; }
            public static bool True(object v) => v is bool b && b;
            public object E(CriteriaOperator op, object t) {
                switch (op) {
                    case null: return null;
                    case OperandParameter p: return ps != null ? ps(p.Name) : p.Value;
                    case OperandValue v: return v.Value is DBNull ? null : v.Value;
                    case OperandProperty p: var pv = GetValue(t, p.PropertyName); return pv is DBNull ? null : pv;
                    case GroupOperator g:
                        var ops = g.Operands.Where(o => o != null);
                        return g.OperatorType == GroupOperatorType.And ? ops.All(o => True(E(o, t))) : ops.Any(o => True(E(o, t)));
                    case UnaryOperator u:
                        var x = E(u.Operand, t);
                        switch (u.OperatorType) {
                            case UnaryOperatorType.Not: return !True(x);
                            case UnaryOperatorType.IsNull: return x == null;
                            case UnaryOperatorType.Minus: return Arith(BinaryOperatorType.Minus, 0, x);
                            default: return x;
                        }
                    case BinaryOperator b: return Bin(b.OperatorType, E(b.LeftOperand, t), E(b.RightOperand, t));
                    case AggregateOperand a:
                        var src = a.IsTopLevel ? rows : Coll(GetValue(t, a.CollectionProperty.PropertyName));
                        return Agg(a.AggregateType, src?.Cast<object>().Where(i => a.Condition == null || True(E(a.Condition, i))), a.AggregatedExpression);
                    case FunctionOperator f: return Fn(f, t);
                }
                throw new NotSupportedException(op.GetType().Name);
            }
            static IEnumerable Coll(object v) => v == null ? null : v is IEnumerable e && !(v is string) ? e : throw new InvalidOperationException(v.GetType().Name + " is not a collection");
            object Agg(Aggregate k, IEnumerable<object> items, CriteriaOperator ex) {
                items = items ?? Enumerable.Empty<object>();
                if (k == Aggregate.Exists) return items.Any();
                if (k == Aggregate.Count) return ex == null ? items.Count() : items.Count(i => E(ex, i) != null);
                object acc = null; int n = 0;
                foreach (var i in items) {
                    var v = E(ex, i); if (v == null) continue; n++;
                    acc = acc == null ? v : k == Aggregate.Max ? (Cmp(v, acc) > 0 ? v : acc) : k == Aggregate.Min ? (Cmp(v, acc) < 0 ? v : acc) : Arith(BinaryOperatorType.Plus, acc, v);
                }
                return k == Aggregate.Avg && acc != null ? Arith(BinaryOperatorType.Divide, acc, n) : acc;
            }
            object Fn(FunctionOperator f, object t) {
                var n = f.Name ?? ""; var ops = f.Operands;
                var custom = CustomFunctionOperatorHelper.GetCustomFunction(n);
                if (custom != null) return custom.Evaluate(ops.Select(o => E(o, t)).ToArray());
                var l = n.ToLowerInvariant();
                if (l == "iif") {
                    int i = 0;
                    for (; i + 1 < ops.Count; i += 2) if (True(E(ops[i], t))) return E(ops[i + 1], t);
                    return i < ops.Count ? E(ops[i], t) : null;
                }
                // report summaries sumSum(x), sumCount(x), ... run over the row set
                if (l.Length > 3 && l.StartsWith("sum", StringComparison.Ordinal) && char.IsLetter(l[3]) && Enum.TryParse(n.Substring(3), true, out Aggregate ag))
                    return Agg(ag, rows?.Cast<object>(), ops.FirstOrDefault());
                var a = ops.Select(o => E(o, t)).ToArray();
                object a0 = a.Length > 0 ? a[0] : null, a1 = a.Length > 1 ? a[1] : null;
                string s0 = a0?.ToString(), s1 = a1?.ToString();
                switch (l) {
                    case "todecimal": return a0 == null ? null : (object)Convert.ToDecimal(a0, Inv);
                    case "todouble": return a0 == null ? null : (object)Convert.ToDouble(a0, Inv);
                    case "tofloat": return a0 == null ? null : (object)Convert.ToSingle(a0, Inv);
                    case "toint": return a0 == null ? null : (object)Convert.ToInt32(a0, Inv);
                    case "tolong": return a0 == null ? null : (object)Convert.ToInt64(a0, Inv);
                    case "tostr": return s0;
                    case "getdate": return a0 is DateTime d ? d.Date : (object)null;
                    case "getyear": return a0 is DateTime y ? y.Year : (object)null;
                    case "getmonth": return a0 is DateTime mo ? mo.Month : (object)null;
                    case "getday": return a0 is DateTime dd ? dd.Day : (object)null;
                    case "adddays": return a0 is DateTime ad && a1 != null ? ad.AddDays(Convert.ToDouble(a1, Inv)) : (object)null;
                    case "isoutlookintervaltoday": return a0 is DateTime td && td.Date == DateTime.Today;
                    case "today": case "localdatetimetoday": return DateTime.Today;
                    case "now": case "localdatetimenow": return DateTime.Now;
                    case "contains": return s0 != null && s1 != null && s0.Contains(s1);
                    case "startswith": return s0 != null && s1 != null && s0.StartsWith(s1, StringComparison.Ordinal);
                    case "endswith": return s0 != null && s1 != null && s0.EndsWith(s1, StringComparison.Ordinal);
                    case "formatstring": return string.Format(CultureInfo.CurrentCulture, s0 ?? "", a.Skip(1).ToArray());
                    case "len": return s0?.Length;
                    case "upper": return s0?.ToUpper();
                    case "lower": return s0?.ToLower();
                    case "trim": return s0?.Trim();
                    case "concat": return string.Concat(a);
                    case "isnull": return a.Length == 1 ? a0 == null : a0 ?? a1;
                    case "isnullorempty": return a0 == null || a0 is string e && e.Length == 0;
                    case "abs": return Cmp(a0, 0) < 0 ? Arith(BinaryOperatorType.Minus, 0, a0) : a0;
                    // In this stub CurrentUserId() always gives null. XAF's CurrentUserId function
                    // gives the key of the logged-on user instead.
                    case "currentuserid": return null;
                }
                // Built-in DevExpress functions that the switch above leaves out, such as
                // Substring, Replace, AddMonths, GetHour and Round, end here with this exception
                // in the stub.
                throw new InvalidOperationException("Unknown function " + n);
            }
            static object Bin(BinaryOperatorType k, object l, object r) {
                switch (k) {
                    case BinaryOperatorType.Equal: return Eq(l, r);
                    case BinaryOperatorType.NotEqual: return !Eq(l, r);
                    case BinaryOperatorType.Greater: return Cmp(l, r) > 0;
                    case BinaryOperatorType.Less: return Cmp(l, r) < 0;
                    case BinaryOperatorType.GreaterOrEqual: return Cmp(l, r) >= 0;
                    case BinaryOperatorType.LessOrEqual: return Cmp(l, r) <= 0;
                    default: return Arith(k, l, r);
                }
            }
            // 0 integral (and enums), 1 float/double, 2 decimal, -1 not a number
            static int Kind(object v) {
                if (!(v is IConvertible c)) return -1;
                var tc = c.GetTypeCode();
                return tc >= TypeCode.SByte && tc <= TypeCode.UInt64 ? 0 : tc == TypeCode.Single || tc == TypeCode.Double ? 1 : tc == TypeCode.Decimal ? 2 : -1;
            }
            static bool Eq(object l, object r) {
                if (l == null || r == null) return l == null && r == null;
                if (Kind(l) >= 0 && Kind(r) >= 0) return Cmp(l, r) == 0;
                if (l is Enum && r is string || l is string && r is Enum) return l.ToString() == r.ToString();
                // Persistent objects of two sessions are the same record when their keys are (as in the query XPO sends).
                if (l is Xpo.PersistentBase a && r is Xpo.PersistentBase b && a.Session != b.Session) return a.GetType() == b.GetType() && Equals(a.Session.GetKeyValue(a), b.Session.GetKeyValue(b));
                return l.Equals(r);
            }
            static int? Cmp(object l, object r) {
                if (l == null || r == null) return null;
                int kl = Kind(l), kr = Kind(r), k = Math.Max(kl, kr);
                if (kl >= 0 && kr >= 0) {
                    if (k == 2) try { return Convert.ToDecimal(l, Inv).CompareTo(Convert.ToDecimal(r, Inv)); } catch (OverflowException) { k = 1; }
                    return k == 1 ? Convert.ToDouble(l, Inv).CompareTo(Convert.ToDouble(r, Inv)) : Convert.ToInt64(l, Inv).CompareTo(Convert.ToInt64(r, Inv));
                }
                if (l is string a && r is string b) return Math.Sign(string.CompareOrdinal(a, b));
                return l.GetType() == r.GetType() && l is IComparable c ? c.CompareTo(r) : (int?)null;
            }
            static bool Wide(object v) { var tc = ((IConvertible)v).GetTypeCode(); return tc == TypeCode.Int64 || tc == TypeCode.UInt64 || tc == TypeCode.UInt32; }
            static object Arith(BinaryOperatorType k, object l, object r) {
                if (l == null || r == null) return null;
                if (k == BinaryOperatorType.Plus && (l is string || r is string)) return string.Concat(l, r);
                if (l is DateTime dt) {
                    if (r is TimeSpan ts && k == BinaryOperatorType.Plus) return dt + ts;
                    if (r is TimeSpan ts2 && k == BinaryOperatorType.Minus) return dt - ts2;
                    if (r is DateTime dt2 && k == BinaryOperatorType.Minus) return dt - dt2;
                }
                int kl = Kind(l), kr = Kind(r), m = Math.Max(kl, kr);
                if (kl < 0 || kr < 0) throw new InvalidOperationException("Cannot apply " + k + " to " + l.GetType().Name + " and " + r.GetType().Name);
                if (m == 2) {
                    decimal a = Convert.ToDecimal(l, Inv), b = Convert.ToDecimal(r, Inv);
                    return k == BinaryOperatorType.Plus ? a + b : k == BinaryOperatorType.Minus ? a - b : k == BinaryOperatorType.Multiply ? a * b : k == BinaryOperatorType.Divide ? a / b : a % b;
                }
                if (m == 1 || k == BinaryOperatorType.Divide) {
                    double a = Convert.ToDouble(l, Inv), b = Convert.ToDouble(r, Inv);
                    return k == BinaryOperatorType.Plus ? a + b : k == BinaryOperatorType.Minus ? a - b : k == BinaryOperatorType.Multiply ? a * b : k == BinaryOperatorType.Divide ? a / b : a % b;
                }
                long x = Convert.ToInt64(l, Inv), y = Convert.ToInt64(r, Inv);
                long z = k == BinaryOperatorType.Plus ? x + y : k == BinaryOperatorType.Minus ? x - y : k == BinaryOperatorType.Multiply ? x * y : x % y;
                return Wide(l) || Wide(r) || z < int.MinValue || z > int.MaxValue ? (object)z : (int)z;
            }
        }
    }
}
