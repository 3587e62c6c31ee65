using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Resolves the generator's marker attributes by class name at three levels: platform-specific,
    /// platform-group and generic. The lookups below try them in that order, so the most specific
    /// match wins.
    /// </summary>
    internal class GeneratorAttributeInfo
    {
        /// <summary>
        /// Every name array is sized by this count and indexed by the GeneratorAttribute value, so
        /// a new enum member needs a slot at each level.
        /// </summary>
        private static readonly int AttributeCount = Enum.GetValues(typeof(GeneratorAttribute)).Length;

        /// <summary>
        /// Generic names are fixed for all platforms. A slot with no mapping stays null.
        /// </summary>
        private static readonly string[] _genericAttributes =
            GetAttributeNames(
                Tuple.Create(GeneratorAttribute.Widget, typeof(WidgetAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(WidgetNamespaceAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetMemberName, typeof(WidgetMemberNameAttribute)),
                Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(SuppressWidgetMemberAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetDependencyProperty, typeof(WidgetDependencyPropertyAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetDefaultNumber, typeof(WidgetDefaultNumberAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetDefaultBoolean, typeof(WidgetDefaultBooleanAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetDefaultString, typeof(WidgetDefaultStringAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetFontProperty, typeof(WidgetFontPropertyAttribute)),
                Tuple.Create(GeneratorAttribute.MainWidget, typeof(MainWidgetAttribute)));

        private readonly string[] _platformAttributes;
        private readonly string[] _platformGroupAttributes;
        private readonly Dictionary<string, GeneratorAttribute> _nameToAttributeTable;

        internal GeneratorAttributeInfo(
            Tuple<GeneratorAttribute, Type>[] platformSpecificAttributes = null,
            Tuple<GeneratorAttribute, Type>[] platformGroupSpecificAttributes = null)
        {
            _platformGroupAttributes =
                GetAttributeNames(platformGroupSpecificAttributes);

            _platformAttributes =
                GetAttributeNames(platformSpecificAttributes);

            _nameToAttributeTable = new Dictionary<string, GeneratorAttribute>();
            // The loop bound comes from the platform array, but all three arrays have length
            // AttributeCount, so every index is valid.
            for (int i = 0; i < _platformAttributes.Length; ++i)
            {
                // A null slot maps to the empty key, so the unused slots all collapse onto one ""
                // entry. The entry written last, from the generic array, is the one that remains.
                _nameToAttributeTable[_platformAttributes[i] ?? String.Empty] = (GeneratorAttribute)i;
                _nameToAttributeTable[_platformGroupAttributes[i] ?? String.Empty] = (GeneratorAttribute)i;
                _nameToAttributeTable[_genericAttributes[i] ?? String.Empty] = (GeneratorAttribute)i;
            }
        }

        /// <summary>
        /// The params form lets the static initializer pass tuples directly. If two tuples name the
        /// same slot, the later one wins.
        /// </summary>
        private static string[] GetAttributeNames(params Tuple<GeneratorAttribute, Type>[] attributeInfos)
        {
            string[] names = new string[AttributeCount];
            if (attributeInfos != null)
            {
                foreach (Tuple<GeneratorAttribute, Type> info in attributeInfos)
                    names[(int)info.Item1] = info.Item2.Name;
            }
            return names;
        }

        internal string GetCompilationConstant(ISymbol symbol)
        {
            AttributeData attr = symbol.GetAttributes().GetAttribute(typeof(ConditionalFeatureAttribute).Name);
            // Assumes that the first constructor argument is the constant's name.
            return attr != null ? attr.ConstructorArguments[0].GetString() : null;
        }

        internal string GetMemberName(ISymbol symbol)
        {
            var attributes = symbol.GetAttributes();

            AttributeData attr =
                       attributes.GetAttribute(_platformAttributes[(int)GeneratorAttribute.WidgetMemberName])
                    ?? attributes.GetAttribute(_platformGroupAttributes[(int)GeneratorAttribute.WidgetMemberName])
                    ?? attributes.GetAttribute(_genericAttributes[(int)GeneratorAttribute.WidgetMemberName]);

            return attr != null ? attr.ConstructorArguments[0].GetString() : null;
        }

        internal string GetTargetNamespace(ISymbol symbol, string sourceNamespace)
        {
            var attributes = symbol.GetAttributes();
            // Each level returns an attribute only when its source-namespace filter matches. If
            // none matches, lookup moves on to the next, less specific level.
            AttributeData namespaceAttrib =
                       GetTargetNamespaceAttrib(attributes.GetAttributes(_platformAttributes[(int)GeneratorAttribute.WidgetNamespace]), sourceNamespace)
                    ?? GetTargetNamespaceAttrib(attributes.GetAttributes(_platformGroupAttributes[(int)GeneratorAttribute.WidgetNamespace]), sourceNamespace)
                    ?? GetTargetNamespaceAttrib(attributes.GetAttributes(_genericAttributes[(int)GeneratorAttribute.WidgetNamespace]), sourceNamespace);

            // Return Value: The return value can be NULL, String.Empty, and non-empty strings.
            // The default value is NULL.
            //
            // If the attribute is not present on the source class, interface, or assembly
            // then we're not remapping it to something else.
            //
            // If it is present, we need to qualify the namespace based on its context.
            // e.g. [WidgetNamespace(Parent="Controls")]
            // We could be using it for a class, or maybe just an interface.
            // If the attribute is just param-less, the source namespace is used.
            // Use String.Empty if nothing should be done to the source namespace (no qualification).
            //
            // We don't need to master the logic for multiple namespaces here anymore since the
            // generator classes will interpret the res for that purpose.
            //
            return namespaceAttrib != null ? namespaceAttrib.ConstructorArguments[0].GetString() : null;
        }

        /// <summary>
        /// Walks the base-type chain, then the assembly, until some level declares a namespace. A
        /// null or empty result falls back to the type's own namespace.
        /// </summary>
        internal string GetTargetNamespaceResolved(INamedTypeSymbol symbol)
        {
            INamedTypeSymbol baseSymbol = symbol;
            string targetNamespace = null;
            string sourceNamespace = symbol.GetNamespace();

            while (targetNamespace == null && baseSymbol != null)
            {
                // The source namespace stays that of the original type even while base types are
                // being checked, so the namespace filters are always matched against the derived
                // type.
                targetNamespace = GetTargetNamespace(baseSymbol, sourceNamespace);
                baseSymbol = baseSymbol.BaseType;
            }

            if (targetNamespace == null)
                targetNamespace = GetTargetNamespace(symbol.ContainingAssembly, sourceNamespace);

            // An empty string from the attribute means "no remapping", which ends up the same as
            // having no attribute.
            if (String.IsNullOrEmpty(targetNamespace))
                targetNamespace = sourceNamespace;

            return targetNamespace;
        }

        /// <summary>
        /// Attributes with a filter sort before unfiltered ones that have the same argument count,
        /// so an exact namespace match beats a catch-all.
        /// </summary>
        private AttributeData GetTargetNamespaceAttrib(IEnumerable<AttributeData> attributes, string sourceNamespace)
        {
            // The best declared attribute is the one which
            // 1) has most number of parameters
            // 2) either doesn't have the second parameter or the second parameter equals to the processed source namespace
            var bestAttrib = attributes.OrderByDescending(a => a.ConstructorArguments.Length)
                                       .ThenBy(a => a.ConstructorArguments.Length == 1 || a.ConstructorArguments[1].IsNull);
            foreach(var attrib in bestAttrib)
            {
                string sourceNamespaceFilter = attrib.ConstructorArguments.Length < 2
                    ? null
                    : attrib.ConstructorArguments[1].GetString();
                // A null source namespace is compared as the empty string, so a filter of ""
                // matches types in the global namespace.
                if(sourceNamespaceFilter != null && !string.Equals(sourceNamespaceFilter, sourceNamespace ?? string.Empty))
                    continue;
                return attrib;
            }
            return null;
        }

        internal AttributeData GetWidgetAttribute(ISymbol symbol)
        {
            var attributes = symbol.GetAttributes();

            AttributeData attr =
                       attributes.GetAttribute(_platformAttributes[(int)GeneratorAttribute.Widget])
                    ?? attributes.GetAttribute(_platformGroupAttributes[(int)GeneratorAttribute.Widget])
                    ?? attributes.GetAttribute(_genericAttributes[(int)GeneratorAttribute.Widget]);

            return attr;
        }

        /// <summary>
        /// The font info is inherited through the containing type, its base types and the assembly.
        /// The tuple holds the split property name prefix, the description, the default font
        /// family, the point size, and the bold and italic defaults.
        /// </summary>
        internal Tuple<string, string, string, double?, Boolean, Boolean> GetWidgetFontInfo(IPropertySymbol symbol)
        {
            AttributeData fontAttrib = AttributeUtilities.GetInheritedAttribute(
                symbol,
                _platformAttributes[(int)GeneratorAttribute.WidgetFontProperty],
                _platformGroupAttributes[(int)GeneratorAttribute.WidgetFontProperty],
                _genericAttributes[(int)GeneratorAttribute.WidgetFontProperty]);

            if (fontAttrib == null)
                return null;

            string propertyNamePrefix = fontAttrib.ConstructorArguments[0].GetString();
            string description = fontAttrib.ConstructorArguments[1].GetString();
            string defaultFontFamily = fontAttrib.ConstructorArguments[2].GetString();
            double? sizeInPoints = fontAttrib.ConstructorArguments[3].GetDouble();
            // A missing or non-bool argument is treated as false.
            bool boldDefault = fontAttrib.ConstructorArguments[4].GetBool() ?? false;
            bool italicDefault = fontAttrib.ConstructorArguments[5].GetBool() ?? false;

            // A negative size means no default point size. For example, -1 becomes null, while 0
            // is kept.
            if (sizeInPoints.HasValue && sizeInPoints.Value < 0)
                sizeInPoints = null;

            return Tuple.Create(
                propertyNamePrefix, description, defaultFontFamily, sizeInPoints, boldDefault, italicDefault);
        }

        internal bool HasMainWidgetAttribute(ISymbol symbol)
        {
            var attributes = symbol.GetAttributes();

            AttributeData attr =
                       attributes.GetAttribute(_platformAttributes[(int)GeneratorAttribute.MainWidget])
                    ?? attributes.GetAttribute(_platformGroupAttributes[(int)GeneratorAttribute.MainWidget])
                    ?? attributes.GetAttribute(_genericAttributes[(int)GeneratorAttribute.MainWidget]);

            return attr != null;
        }

        internal bool HasSuppressMemberAttribute(ISymbol symbol)
        {
            ImmutableArray<AttributeData> attributes = symbol.GetAttributes();
            AttributeData suppressAttr = attributes.GetAttribute(_platformAttributes[(int)GeneratorAttribute.SuppressWidgetMember])
                                         ?? attributes.GetAttribute(_platformGroupAttributes[(int)GeneratorAttribute.SuppressWidgetMember])
                                         ?? attributes.GetAttribute(_genericAttributes[(int)GeneratorAttribute.SuppressWidgetMember]);
            return suppressAttr != null;
        }

        private bool IsAttribute(string attributeName, GeneratorAttribute attribId)
        {
            return (attributeName == _genericAttributes[(int)attribId] ||
                    attributeName == _platformGroupAttributes[(int)attribId] ||
                    attributeName == _platformAttributes[(int)attribId]);
        }

        internal bool IsDefaultBoolAttribute(string attributeName)
        {
            return IsAttribute(attributeName, GeneratorAttribute.WidgetDefaultBoolean);
        }

        internal bool IsDefaultNumberAttribute(string attributeName)
        {
            return IsAttribute(attributeName, GeneratorAttribute.WidgetDefaultNumber);
        }

        internal bool IsDefaultStringAttribute(string attributeName)
        {
            return IsAttribute(attributeName, GeneratorAttribute.WidgetDefaultString);
        }

        /// <summary>
        /// The type's own name and its base types' names are checked by name only, so a user type
        /// that shares a name with a marker is treated as a marker too.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "A dictionary here doesn't make sense -- just a binary tree which the compiler will generate for us if we use a switch.")]
        internal bool IsGeneratorAttributeType(ITypeSymbol type)
        {
            // When we use an attribute with generics, it just shows up as a named type.
            // We need to see if this is one of our attributes, so we can clear it off the base
            // type chain (so DateDay<T> doesn't derive from DataPrimitive<T,T> for example).
            // When we do this, we'll get the compile message:
            // error C=8502: The attribute type 'WidgetDependencyPropertyAttribute<T>' must be 
            // derived from 'System.Attribute'
            // But that's okay we still want to remove this, otherwise we'll confuse DataPrimitive<T,T> etc
            // into thinking they have proeprties of a different type than they actually do.
            //
            while (type != null)
            {
                // This also matches the "" key when a type's name is empty, because the unused
                // slots map to that key.
                if (_nameToAttributeTable.ContainsKey(type.Name))
                    return true;

                switch (type.Name)
                {
                    case "WidgetAttributeBase":
                    case "WidgetModuleParentAttribute":
                    case "WidgetModuleExclusionParentAttribute":
                    case "ClientNameAttribute":
                    case "DontObfuscateAttribute":
                    case "WeakAttribute":
                    case "WidgetIgnoreDependsAttribute":
                    case "WinMDTypeAttribute":
                        return true;
                }

                type = type.BaseType;
            }

            return false;
        }

        internal bool ShouldBeDependencyProperty(IPropertySymbol symbol)
        {
            AttributeData attr = AttributeUtilities.GetInheritedAttribute(
                symbol,
                _platformAttributes[(int)GeneratorAttribute.WidgetDependencyProperty],
                _platformGroupAttributes[(int)GeneratorAttribute.WidgetDependencyProperty],
                _genericAttributes[(int)GeneratorAttribute.WidgetDependencyProperty]);

            if (attr == null)
                return false;

            // A bare [WidgetDependencyProperty] means true. When an argument is given, only the
            // literal C# text "true" counts.
            if (attr.ConstructorArguments.Count() == 0)
                return true;

            return (attr.ConstructorArguments[0].ToCSharpString() == "true");
        }
    }
}
