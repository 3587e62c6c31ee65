using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Each member names one of the generated types built from a single control: the public type,
    /// its internal implementation partial, or its public partial companion.
    /// </summary>
    internal enum GeneratedTypeKind
    {
        /// <summary>
        /// e.g.: Xamina.Widget
        /// </summary>
        MainPublicType,

        /// <summary>
        /// Implementation of Widget that implements internal logic, also used by child types - e.g.: Xamina.ControlImplementation
        /// </summary>
        InternalPartialType,

        /// <summary>
        /// Partial companion of MainPublicType that implements public members, e.g.: Xamina.Controls.Widget
        /// </summary>
        ExtendedPublicPartialType
    }

    /// <summary>
    /// Implementations return a syntax expression that converts the given expression for the
    /// symbol's type, given the type that makes the call.
    /// </summary>
    internal delegate ExpressionSyntax TypeConversion(ITypeSymbol symbol,
        ExpressionSyntax expression, INamedTypeSymbol invokingType);

    /// <summary>
    /// Function that converts a framework-specific type (in XF - UWP, WPF) to its native equivalent (in XF - Xamarin.Forms)
    /// </summary>
    internal delegate ExpressionSyntax ConvertXfToNative(
        Func<ITypeSymbol, ExpressionSyntax, ISymbol, ExpressionSyntax> typeConversion,
        ExpressionSyntax expression);

    /// <summary>
    /// Builds the getter expression for one split property item from the implementation object and
    /// the internal property it maps to.
    /// </summary>
    internal delegate ExpressionSyntax GetSplitProperty(ExpressionSyntax implementationExpression,
        ExpressionSyntax internalPropertyExpression, SplitPropertyItem splitItem);

    /// <summary>
    /// Setter counterpart of GetSplitProperty; it also takes the value expression being assigned.
    /// </summary>
    internal delegate ExpressionSyntax SetSplitProperty(ExpressionSyntax implementationExpression,
        ExpressionSyntax internalPropertyExpression, SplitPropertyItem splitItem, ExpressionSyntax expression);
}
