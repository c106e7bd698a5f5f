// Stand-in for the DevExpress attributes that the business objects carry: model, appearance and validation rules.
using System;

namespace DevExpress.Persistent.Base {
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)] public class DefaultClassOptionsAttribute : Attribute { }
    public class ImageNameAttribute : Attribute { public ImageNameAttribute(string imageName) { ImageName = imageName; } public string ImageName { get; } }
    public class VisibleInListViewAttribute : Attribute { public VisibleInListViewAttribute(bool visible) { Value = visible; } public bool Value { get; } }
    public class VisibleInDetailViewAttribute : Attribute { public VisibleInDetailViewAttribute(bool visible) { Value = visible; } public bool Value { get; } }
    public class VisibleInLookupListViewAttribute : Attribute { public VisibleInLookupListViewAttribute(bool visible) { Value = visible; } public bool Value { get; } }
    public class ImmediatePostDataAttribute : Attribute { public ImmediatePostDataAttribute() : this(true) { } public ImmediatePostDataAttribute(bool value) { Value = value; } public bool Value { get; } }
    public class DataSourcePropertyAttribute : Attribute { public DataSourcePropertyAttribute(string dataSourceProperty) { DataSourceProperty = dataSourceProperty; } public string DataSourceProperty { get; } }
    public class DataSourceCriteriaAttribute : Attribute { public DataSourceCriteriaAttribute(string criteria) { DataSourceCriteria = criteria; } public string DataSourceCriteria { get; } }
    public class DataSourceCriteriaPropertyAttribute : Attribute { public DataSourceCriteriaPropertyAttribute(string propertyName) { PropertyName = propertyName; } public string PropertyName { get; } }
    public enum SecurityPermissionState { Allow, Deny }
    public enum SecurityPermissionPolicy { DenyAllByDefault, ReadOnlyAllByDefault, AllowAllByDefault }
}
namespace DevExpress.ExpressApp.DC {
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)] public class DomainComponentAttribute : Attribute { }
    public class XafDisplayNameAttribute : Attribute { public XafDisplayNameAttribute(string displayName) { DisplayName = displayName; } public string DisplayName { get; } }
    public class XafDefaultPropertyAttribute : Attribute { public XafDefaultPropertyAttribute(string name) { Name = name; } public string Name { get; } }
}
namespace DevExpress.ExpressApp.SystemModule {
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class ListViewFilterAttribute : Attribute {
        public ListViewFilterAttribute(string caption, string criteria) { Caption = caption; Criteria = criteria; }
        public string Caption { get; } public string Criteria { get; }
    }
}
namespace DevExpress.Drawing {
    [Flags] public enum DXFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }
}
namespace DevExpress.ExpressApp.ConditionalAppearance {
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property, AllowMultiple = true)]
    public class AppearanceAttribute : Attribute {
        public AppearanceAttribute(string id) { Id = id; }
        public string Id { get; }
        public string AppearanceItemType { get; set; } public string TargetItems { get; set; } public string Criteria { get; set; } public string Context { get; set; }
        public string FontColor { get; set; } public string BackColor { get; set; } public DevExpress.Drawing.DXFontStyle FontStyle { get; set; } public int Priority { get; set; }
    }
}
namespace DevExpress.Persistent.Validation {
    public enum DefaultContexts { Save, Delete }
    /// <summary>A rule declared on a class or member; the validation stand-in checks it on save or delete.</summary>
    public abstract class RuleBaseAttribute : Attribute {
        protected RuleBaseAttribute(string id, DefaultContexts context, string messageTemplate) { Id = id; TargetContextIDs = context; CustomMessageTemplate = messageTemplate; }
        public string Id { get; }
        public DefaultContexts TargetContextIDs { get; }
        public string CustomMessageTemplate { get; set; }
        public string TargetCriteria { get; set; }
        public bool SkipNullOrEmptyValues { get; set; } = true;
    }
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class RuleRequiredFieldAttribute : RuleBaseAttribute { public RuleRequiredFieldAttribute() : base(null, DefaultContexts.Save, null) { } }
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class RuleUniqueValueAttribute : RuleBaseAttribute { public RuleUniqueValueAttribute() : base(null, DefaultContexts.Save, null) { } }
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property, AllowMultiple = true)]
    public class RuleCriteriaAttribute : RuleBaseAttribute {
        public RuleCriteriaAttribute(string id, DefaultContexts context, string criteria) : this(id, context, criteria, null) { }
        public RuleCriteriaAttribute(string id, DefaultContexts context, string criteria, string messageTemplate) : base(id, context, messageTemplate) { Criteria = criteria; }
        public string Criteria { get; }
    }
    [AttributeUsage(AttributeTargets.Property)]
    public class RuleFromBoolPropertyAttribute : RuleBaseAttribute {
        public RuleFromBoolPropertyAttribute(string id, DefaultContexts context, string messageTemplate) : base(id, context, messageTemplate) { }
    }
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class RuleObjectExistsAttribute : RuleBaseAttribute {
        public RuleObjectExistsAttribute(string id, DefaultContexts context, string criteria) : base(id, context, null) { Criteria = criteria; }
        public string Criteria { get; }
        public bool InvertResult { get; set; }
    }
}
namespace DevExpress.ExpressApp.Data {
    /// <summary>The key member of a non-persistent class.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)] public class KeyAttribute : Attribute { }
}
namespace System.ComponentModel.DataAnnotations {
    // The .NET assembly of this namespace also holds an AssociationAttribute that would clash with XPO's
    // in the files that import both; the program uses only Editable from it.
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class EditableAttribute : Attribute { public EditableAttribute(bool allowEdit) { AllowEdit = allowEdit; } public bool AllowEdit { get; } }
}
