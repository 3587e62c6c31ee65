/*
 * Helpers that find Roslyn AttributeData by attribute class name on symbols and read widget naming
 * from it. GetAttributes filters an attribute array by name. The GetInheritedAttribute overloads
 * search a member, then its containing type and that type's base chain, then the containing
 * assembly, trying three names in priority order at each level and stopping at the first hit.
 * HasAttribute walks only the base chain. The remaining methods pull a widget name or an
 * assembly-wide class prefix out of constructor or named arguments.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
    internal static partial class AttributeUtilities
    {
        /// <summary>
        /// Matches are yielded lazily as the caller enumerates. Every attribute whose class name
        /// equals the given one is returned, and no match yields an empty sequence.
        /// </summary>
        internal static IEnumerable<AttributeData> GetAttributes(this ImmutableArray<AttributeData> attributes, string attributeClassName)
        {
            foreach (AttributeData a in attributes)
            {
                if (GeneratorUtilities.GetName(a.AttributeClass) == attributeClassName)
                    yield return a;
            }
        }

        internal static AttributeData GetInheritedAttribute(ISymbol symbol, string mainAttributeClassName, string secondaryAttributeClass, string tertiaryAttributeClass)
        {
            // Within one level the main name beats the other two. Even so, a secondary attribute
            // on the member still wins over a main attribute on its type.
            AttributeData attributeData = 
                symbol.GetAttributes().GetAttribute(mainAttributeClassName)
                ?? symbol.GetAttributes().GetAttribute(secondaryAttributeClass)
                ?? symbol.GetAttributes().GetAttribute(tertiaryAttributeClass);
            if (attributeData == null)
                attributeData = GetInheritedAttribute(symbol.ContainingType, mainAttributeClassName, secondaryAttributeClass, tertiaryAttributeClass);

            return attributeData;
        }

        internal static AttributeData GetInheritedAttribute(INamedTypeSymbol symbol, string mainAttributeClassName, string secondaryAttributeClass, string tertiaryAttributeClass)
        {
            AttributeData attributeData = null;

            // We loop until the attribute is found or we hit the top-level type in the
            // base class chain.
            INamedTypeSymbol typeToSearch = symbol;
            // The loop body runs on the starting type before any null test, so symbol must not be
            // null. Each level tries all three names before moving to its BaseType.
            do
            {
                attributeData = typeToSearch.GetAttributes().GetAttribute(mainAttributeClassName)
                                ?? typeToSearch.GetAttributes().GetAttribute(secondaryAttributeClass)
                                ?? typeToSearch.GetAttributes().GetAttribute(tertiaryAttributeClass);
                // The assembly fallback after the loop uses the starting type's
                // ContainingAssembly, not that of the base type where the search ended.
                typeToSearch = typeToSearch.BaseType;
            } while (typeToSearch != null && attributeData == null);

            // Still nothing, so look at assembly
            // For backward compat we have to support all 3 here, and unfortunately must search for them all up the chain of base types
            return attributeData ??
                   symbol.ContainingAssembly.GetAttributes().GetAttribute(mainAttributeClassName) ??
                   symbol.ContainingAssembly.GetAttributes().GetAttribute(secondaryAttributeClass) ??
                   symbol.ContainingAssembly.GetAttributes().GetAttribute(tertiaryAttributeClass);
        }

        internal static string GetWidgetName(AttributeData widgetAttribute)
        {
            // The [Widget<T>("widget_name")] where T: Attribute usage results
            // in a different format for the attribute data
            string widgetName = null;
            // Exactly one constructor argument wins. Otherwise the first named argument called
            // Name is used, and with neither the result is null. For example, a constructor
            // argument "grid" gives "grid", as does Name = "grid" with no constructor argument.
            if (widgetAttribute.ConstructorArguments.Count() == 1)
                widgetName = widgetAttribute.ConstructorArguments[0].GetString();
            else if (widgetAttribute.NamedArguments.Any())
            {
                foreach (var argument in widgetAttribute.NamedArguments)
                {
                    if (argument.Key == "Name")
                    {
                        widgetName = argument.Value.GetString();
                        break;
                    }
                }
            }
            return widgetName;
        }

        internal static string GetUniqueAssemblyClassName(IAssemblySymbol assembly, string className)
        {
            // The prefix is read only from the assembly's own attributes, and its first
            // constructor argument is prepended. For a prefix Xy and class name Grid, the result
            // is XyGrid; without the attribute the name comes back unchanged.
            AttributeData widgetPrefixAttr = assembly.GetAttributes().GetAttribute(typeof(WidgetUniquePrefixAttribute).Name);
            if (widgetPrefixAttr != null)
                className = widgetPrefixAttr.ConstructorArguments[0].GetString() + className;

            return className;
        }

        // Determine whether an attribute exists and check its base types as well.
        //
        internal static bool HasAttribute(INamedTypeSymbol symbol, string attributeName)
        {
            // A null symbol, or reaching a type with no BaseType, ends the search with false.
            // Unlike GetInheritedAttribute, this matches a single name and never consults the
            // assembly.
            if (symbol != null)
            {
                if (symbol.GetAttributes().GetAttribute(attributeName) != null)
                    return true;

                INamedTypeSymbol baseType = symbol.BaseType;
                if (baseType != null)
                    return HasAttribute(baseType, attributeName);
            }

            return false;
        }
    }

}
