/*
 * Supplies the System.Windows types DependencyProperty, DependencyPropertyKey and
 * PropertyChangedCallback to the shared XAML type builder by overriding its type properties, so
 * generated dependency-property code refers to the WPF types.
 */
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
    internal class WpfTypeBuilder : XamlTypeBuilder
    {
        public WpfTypeBuilder(WpfApiGenerator generator)
            : base(generator)
        {
        }

        protected override TypeSyntax DependencyPropertyKeyType
        {
            get { return _DependencyPropertyKeyType; }
        }

        protected override TypeSyntax DependencyPropertyType
        {
            get { return _DependencyPropertyType; }
        }

        protected override TypeSyntax PropertyChangedCallbackType
        {
            get { return _PropertyChangedCallbackType; }
        }

        /// <summary>
        /// The type syntax nodes are built once as static, fully qualified names, so the generated
        /// code does not need a using directive for System.Windows.
        /// </summary>
        private static readonly TypeSyntax _DependencyPropertyType = SyntaxFactory.QualifiedName(
            SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("Windows")),
            SyntaxFactory.IdentifierName("DependencyProperty"));

        private static readonly TypeSyntax _DependencyPropertyKeyType = SyntaxFactory.QualifiedName(
            SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("Windows")),
            SyntaxFactory.IdentifierName("DependencyPropertyKey"));

        private static readonly TypeSyntax _PropertyChangedCallbackType = SyntaxFactory.QualifiedName(
            SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("Windows")),
            SyntaxFactory.IdentifierName("PropertyChangedCallback"));
    }
}
