/*
 * Describes the properties that one property is split into and the values attached to them.
 * SplitPropertyItemDefinition holds a suffix, comment template, type, getter and setter, default
 * value and flags; its With methods return modified copies instead of changing fields.
 * SplitPropertyItem and FontSplitPropertyItem bind a definition to a concrete name, documentation
 * comment and the parent and associated property symbols. WithDefaultValues swaps in a new
 * definition inside an immutable array, and XamarinFormSplitPropertyItemInfo pairs a suffix with
 * two conversion delegates.
 */
using System;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis;
using System.Collections.Immutable;

namespace Infragistics.ApiGenerator
{
    internal class SplitPropertyItemDefinition
    {
        internal readonly string PropertyNameWithoutPrefix;
        internal readonly string PropertyNameSuffix;
        internal readonly string PropertyCommentTemplate;
        internal readonly IGTypeSymbol PropertyType;
        internal readonly GetSplitProperty Getter;
        internal readonly SetSplitProperty Setter;
        internal readonly ExpressionSyntax DefaultValue;
        internal readonly AttributeListSyntax Attributes;
        internal readonly SplitPropertyItemFlags Flags;
        internal readonly XamarinFormSplitPropertyItemInfo XfMediatorSyncInfo;
        internal readonly ExpressionSyntax CompilationConstant;

        public SplitPropertyItemDefinition(
            string propertyNameSuffix,
            string propertyCommentTemplate,
            IGTypeSymbol propertyType,
            GetSplitProperty getter,
            SetSplitProperty setter,
            ExpressionSyntax defaultValue = null,
            AttributeListSyntax attributes = null,
            SplitPropertyItemFlags flags = SplitPropertyItemFlags.None,
            XamarinFormSplitPropertyItemInfo xfMediatorSyncInfo = null,
            string propertyNameWithoutPrefix = null,
            ExpressionSyntax compilationConstant = null)
        {
            if (string.IsNullOrEmpty(propertyNameSuffix))
                throw new InvalidOperationException("The propertyNameSuffix cannot be empty");

            if (propertyType == null)
                throw new InvalidOperationException(string.Format("The property type syntax for {0} is null", propertyType));

            if (getter == null)
                throw new InvalidOperationException(string.Format("The property getter for {0} cannot be null", propertyType));

            // The formatted result is thrown away; the call only makes a malformed template or one
            // that uses an index above 0 throw now, e.g. "{0} color" passes while "{1} color"
            // throws a FormatException.
            if (!string.IsNullOrEmpty(propertyCommentTemplate)) // this will throw is the template is bad
                string.Format(propertyCommentTemplate, "Foo");

            this.PropertyNameWithoutPrefix = propertyNameWithoutPrefix;
            this.PropertyNameSuffix = propertyNameSuffix;
            this.PropertyCommentTemplate = propertyCommentTemplate;
            this.PropertyType = propertyType;
            this.Getter = getter;
            this.Setter = setter;
            this.DefaultValue = defaultValue;
            this.Attributes = attributes;
            this.Flags = flags;
            this.XfMediatorSyncInfo = xfMediatorSyncInfo;
            this.CompilationConstant = compilationConstant;
        }

        /// <summary>
        /// With prefix "Title" and suffix "Color" this gives "TitleColor"; an empty or null prefix
        /// returns PropertyNameWithoutPrefix when one is set, otherwise just the suffix, since
        /// concatenating null adds nothing.
        /// </summary>
        internal string GetPropertyName(string prefix)
        {
            if (string.IsNullOrEmpty(prefix))
            {
                if (!string.IsNullOrEmpty(PropertyNameWithoutPrefix))
                    return this.PropertyNameWithoutPrefix;
            }
            return prefix + this.PropertyNameSuffix;
        }

        internal bool HasFlag(SplitPropertyItemFlags flag)
        {
            // True only when every bit of flag is set, so a combined flag needs all its parts, and
            // passing None always returns true.
            return (this.Flags & flag) == flag;
        }

        /// <summary>
        /// Builds a whole new definition, so the constructor checks run again and a null getter
        /// throws here too.
        /// </summary>
        internal SplitPropertyItemDefinition WithGetterAndSetter(GetSplitProperty getter, SetSplitProperty setter)
        {
            return new SplitPropertyItemDefinition(
                PropertyNameSuffix,
                PropertyCommentTemplate,
                PropertyType,
                getter,
                setter,
                this.DefaultValue,
                this.Attributes,
                this.Flags,
                this.XfMediatorSyncInfo,
                PropertyNameWithoutPrefix,
                this.CompilationConstant);
        }

        internal SplitPropertyItemDefinition WithDefaultValue(ExpressionSyntax defaultValueExpression)
        {
            // Returns this same instance when nothing changes, which WithDefaultValues relies on
            // to tell that no replacement is needed.
            if (defaultValueExpression == this.DefaultValue)
                return this;

            return new SplitPropertyItemDefinition(
                PropertyNameSuffix,
                PropertyCommentTemplate,
                PropertyType,
                Getter,
                Setter,
                defaultValueExpression,
                Attributes,
                Flags,
                XfMediatorSyncInfo,
                PropertyNameWithoutPrefix,
                this.CompilationConstant);
        }
    }

    /// <summary>
    /// Adds separate default expressions for font family, size and style to an ordinary split item.
    /// </summary>
    internal class FontSplitPropertyItem : SplitPropertyItem
    {
        internal readonly ExpressionSyntax DefaultFontFamily;
        internal readonly ExpressionSyntax DefaultFontSize;
        internal readonly ExpressionSyntax DefaultFontStyle;

        internal FontSplitPropertyItem(
            ExpressionSyntax defaultFamily,
            ExpressionSyntax defaultSize,
            ExpressionSyntax defaultStyle,
            string name,
            DocumentationCommentTriviaSyntax comment,
            SplitPropertyItemDefinition info,
            IPropertySymbol parentProperty,
            IPropertySymbol associatedProperty)
            : base(name, comment, info, parentProperty, associatedProperty) {
            this.DefaultFontFamily = defaultFamily;
            this.DefaultFontSize = defaultSize;
            this.DefaultFontStyle = defaultStyle;
        }
    }

    /// <summary>
    /// Only stores its values; the name and comment are kept as given, apart from Info.
    /// </summary>
    internal class SplitPropertyItem
    {
        internal readonly SplitPropertyItemDefinition Info;
        internal readonly string Name;
        internal readonly DocumentationCommentTriviaSyntax Comment;

        internal readonly IPropertySymbol AssociatedProperty;
        internal readonly IPropertySymbol ParentProperty;

        internal SplitPropertyItem(
            string name,
            DocumentationCommentTriviaSyntax comment,
            SplitPropertyItemDefinition info,
            IPropertySymbol parentProperty,
            IPropertySymbol associatedProperty)
        {
            this.Name = name;
            this.Info = info;
            this.Comment = comment;

            this.AssociatedProperty = associatedProperty;
            this.ParentProperty = parentProperty;
        }
    }

    internal static class SplitPropertyUtilities
    {
        /// <summary>
        /// Only the first definition whose suffix matches is considered: it is replaced through
        /// SetItem, which yields a new array, and the original array is returned if no suffix
        /// matches or the default value does not change.
        /// </summary>
        internal static ImmutableArray<SplitPropertyItemDefinition> WithDefaultValues(this
        ImmutableArray<SplitPropertyItemDefinition> array, string propertySuffix, ExpressionSyntax defaultExpression)
        {
            for (int i = 0; i < array.Length; i++)
            {
                if (array[i].PropertyNameSuffix == propertySuffix)
                {
                    var info = array[i].WithDefaultValue(defaultExpression);
                    // WithDefaultValue returns the same object when the default value is
                    // unchanged, so the loop stops and the unchanged array is returned.
                    if (info == null || info == array[i])
                        break;

                    return array.SetItem(i, info);
                }
            }
            return array;
        }
    }

    internal class XamarinFormSplitPropertyItemInfo
    {
        /// <summary>
        /// Identity conversion that hands back the input syntax unchanged, ignoring the target type
        /// and containing member.
        /// </summary>
        static readonly ConvertXfToNative NoConversion = (targetType, xfSyntax, containingMember) => xfSyntax;

        internal readonly string XamarinFormPropertySuffix;
        internal readonly ConvertXfToNative FromXfToNative;
        internal readonly ConvertXfToNative FromNativeToXf;

        /// <summary>
        /// Uses the identity conversion in both directions, for a property whose value needs no
        /// translation between the two sides.
        /// </summary>
        internal XamarinFormSplitPropertyItemInfo(string xfPropertySuffix)
            : this(xfPropertySuffix, NoConversion, NoConversion)
        {
        }

        internal XamarinFormSplitPropertyItemInfo(string xfPropertySuffix, ConvertXfToNative fromXfToNative, ConvertXfToNative fromNativeToXf)
        {
            this.XamarinFormPropertySuffix = xfPropertySuffix;
            this.FromXfToNative = fromXfToNative;
            this.FromNativeToXf = fromNativeToXf;
        }
    }
}
