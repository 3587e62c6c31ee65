/*
 * Supplies the UWP-specific Roslyn type names behind the dependency property type, key type and
 * change callback type that the XamlTypeBuilder base asks for through its overridable properties;
 * each name is built once as a static syntax node and returned by the overrides.
 */
using Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    class UwpTypeBuilder : XamlTypeBuilder
    {



        /// <summary>
        /// Passes the UWP generator straight to the XamlTypeBuilder base.
        /// </summary>
        public UwpTypeBuilder(UwpApiGenerator generator)
            : base(generator)
        {

        }

        /// <summary>
        /// QualifiedName nests left to right, so the innermost pair forms Windows.UI, then
        /// Windows.UI.Xaml, then Windows.UI.Xaml.DependencyProperty.
        /// </summary>
        private static readonly Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax _DependencyPropertyType =
            SyntaxFactory.QualifiedName(
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Windows"), SyntaxFactory.IdentifierName("UI")), SyntaxFactory.IdentifierName("Xaml")), SyntaxFactory.IdentifierName("DependencyProperty"));

        /// <summary>
        /// Only two parts deep, giving Infragistics.DependencyPropertyKey rather than a
        /// Windows.UI.Xaml type.
        /// </summary>
        private static readonly Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax _DependencyPropertyKeyType =
            SyntaxFactory.QualifiedName(
                SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("DependencyPropertyKey"));

        /// <summary>
        /// Same nesting as the dependency property name, ending in PropertyChangedCallback.
        /// </summary>
        private static readonly Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax _PropertyChangedCallbackType =
            SyntaxFactory.QualifiedName(
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Windows"), SyntaxFactory.IdentifierName("UI")), SyntaxFactory.IdentifierName("Xaml")), SyntaxFactory.IdentifierName("PropertyChangedCallback"));

        /// <summary>
        /// Each override returns the same cached node on every call instead of building a new one.
        /// </summary>
        protected override Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax DependencyPropertyKeyType
        {
            get
            {
                return _DependencyPropertyKeyType;
            }
        }

        protected override Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax DependencyPropertyType
        {
            get { return _DependencyPropertyType; }
        }

        protected override Microsoft.CodeAnalysis.CSharp.Syntax.TypeSyntax PropertyChangedCallbackType
        {
            get { return _PropertyChangedCallbackType; }
        }
    }
}
