/*
 * Registers the conversions between five portable core types (Rect, Point, Brush, Color and
 * Thickness) and their public counterparts, and builds the syntax those conversions emit.
 * AddCoreConverters passes each internal type name, public name and namespace to
 * generator.AddConversion. Both converter lambdas of each pair call ConvertCoreType, so either
 * direction emits the same shape of call. ConvertCoreType wraps the given expression in a call to
 * a method of Infragistics.Core.APIConverter, named by apiConverterMethodName.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Defines helper methods for converting data between native and customer-facing data.
    /// </summary>
    static class Converters
    {
        /// <summary>
        /// Adds converters between core configuration types.
        /// </summary>
        internal static void AddCoreConverters(ApiGenerator generator)
        {
            // Define type conversions for the core portable types.
            var rect = generator.AddConversion("Infragistics.Portable.Rect", "Rect", "Infragistics.Core",
                (s, e, i) => ConvertCoreType(s, e),
                (s, e, i) => ConvertCoreType(s, e),
                isUnwrapping: false);

            var point = generator.AddConversion("Infragistics.Portable.Point", "Point", "Infragistics.Core",
                (s, e, i) => ConvertCoreType(s, e),
                (s, e, i) => ConvertCoreType(s, e),
                isUnwrapping: false);

            var brush = generator.AddConversion("Infragistics.Portable.Graphics.Media.Brush", "Brush", "Infragistics.Core.Graphics",
                (s, e, i) => ConvertCoreType(s, e),
                (s, e, i) => ConvertCoreType(s, e),
                isUnwrapping: false);

            var color = generator.AddConversion("Infragistics.Portable.Graphics.Media.Color", "Color", "Infragistics.Core.Graphics",
                (s, e, i) => ConvertCoreType(s, e),
                (s, e, i) => ConvertCoreType(s, e),
                isUnwrapping: false);

            var thickness = generator.AddConversion("Infragistics.Portable.Graphics.Media.Thickness", "Thickness", "Infragistics.Core.Graphics",
                (s, e, i) => ConvertCoreType(s, e),
                (s, e, i) => ConvertCoreType(s, e),
                isUnwrapping: false);

        }

        /// <summary>
        /// With the default name, an expression bounds becomes
        /// Infragistics.Core.APIConverter.Convert(bounds). internalType is not read, so the emitted
        /// call is the same whatever type is passed.
        /// </summary>
        internal static ExpressionSyntax ConvertCoreType(
            ITypeSymbol internalType,
            ExpressionSyntax expression,
            string apiConverterMethodName = "Convert")
        {
            return
                SyntaxFactory.InvocationExpression(
                    SyntaxFactory.MemberAccessExpression(
                        SyntaxKind.SimpleMemberAccessExpression,
                        SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("Core")), SyntaxFactory.IdentifierName("APIConverter")),
                        SyntaxFactory.IdentifierName(apiConverterMethodName)
                        ))
                    .WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }

    }
}
