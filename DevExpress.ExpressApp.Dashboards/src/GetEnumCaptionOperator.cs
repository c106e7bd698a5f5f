using System;
using System.Collections.Generic;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Utils;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp.Dashboards {
    /// <summary>
    /// Provides an extended version of the GetEnumCaption operator where an enumeration or its members have a caption.
    /// </summary>
    public class GetEnumCaptionOperator : ICustomFunctionOperator {
        /// <summary>
        /// One shared instance; RegisterEnums fills its cache, which Evaluate reads too.
        /// </summary>
        private static readonly GetEnumCaptionOperator instance = new GetEnumCaptionOperator();
        /// <summary>
        /// The GetEnumCaption operator's system name.
        /// </summary>
        public const string OperatorName = "GetEnumCaption";
        /// <summary>
        /// Cache of descriptors per enum type; not synchronized, so concurrent use shares it
        /// unguarded.
        /// </summary>
        private Dictionary<Type, EnumDescriptor> enumDescriptors = new Dictionary<Type, EnumDescriptor>();
        /// <summary>
        /// Returns the caption of the enumeration value passed as the first operand.
        /// </summary>
        /// <param name="operands">An array of the operator's parameters.</param>
        /// <returns>The caption of the enumeration value.</returns>
        public object Evaluate(params object[] operands) {
            object value = operands[0];
            // An empty value (a null first operand) has an empty caption.
            if(value == null) return string.Empty;
            Type valueType = value.GetType();
            EnumDescriptor enumDescriptor;
            if(!enumDescriptors.TryGetValue(valueType, out enumDescriptor)) {
                enumDescriptor = new EnumDescriptor(valueType);
                // Unregistered types are described on first use and cached for later calls.
                enumDescriptors[valueType] = enumDescriptor;
            }
            return enumDescriptor.GetCaption(value);
        }
        /// <summary>
        /// Gets the GetEnumCaption operator's system name.
        /// </summary>
        public string Name {
            get { return OperatorName; }
        }
        /// <summary>
        /// Gets the operation's result type.
        /// </summary>
        /// <param name="operands">An array of function parameters.</param>
        /// <returns>The operation's result type.</returns>
        public Type ResultType(params Type[] operands) {
            // Always string, whatever the operand types.
            return typeof(string);
        }
        /// <summary>
        /// Registers the GetEnumCaption operator with the current custom function operator registrator.
        /// </summary>
        public static void Register() {
            CustomFunctionOperatorHelper.Register(instance);
        }
        /// <summary>
        /// Registers enumeration items with the current custom function operator registrator.
        /// </summary>
        /// <param name="typeInfo">A registrable class. All the enumerations defined in this class are registered. </param>
        public static void RegisterEnums(ITypeInfo typeInfo) {
            foreach(IMemberInfo memberInfo in typeInfo.Members) {
                // Only visible members register; hidden enum members fall back to the lazy path in
                // Evaluate.
                if(memberInfo.IsVisible) {
                    Type defaultMemberItemType = EnumDescriptor.GetEnumType(memberInfo.MemberType);
                    if(defaultMemberItemType != null) {
                        // Overwrites any cached descriptor, so each fill rebuilds the descriptor
                        // for these enums.
                        instance.enumDescriptors[defaultMemberItemType] = new EnumDescriptor(defaultMemberItemType);
                    }
                }
            }
        }
    }
}
