/*
 * For each symbol that the Xamarin.Forms type builder says needs a renderer, this adds an empty
 * internal partial class named after that symbol's generated type name plus "Renderer" (so Foo
 * yields FooRenderer). The class is passed through the generator's WithIfDef for the symbol and
 * added to the given namespace. The registration class comes from the base builder's
 * OnAfterCreateTypes.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;


namespace Infragistics.ApiGenerator
{
	internal class XamarinRendererPclTypeBuilder : XamarinRendererTypeBuilder
	{
		#region Methods
		#region Internal

		#region Constructor
		internal XamarinRendererPclTypeBuilder( XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator )
			: base( xfGenerator, nativeGenerator )
		{
		}
		#endregion //Constructor

		#region CreateTypes
		public override void CreateTypes( CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace )
		{
			// Symbols that need no renderer produce no type at all.
			if ( this.XFTypeBuilder.NeedsRendererClass( symbol ) )
			{
				var type = SyntaxFactory
							.ClassDeclaration( this.Generator.GetTypeInfo( symbol, false ).Name + RendererSuffix )
							.WithModifiers( GeneratorUtilities.InternalPartialTokenList );

				builder.AddType( @namespace, this.Generator.WithIfDef( symbol, type ), GeneratedTypeKind.MainPublicType );
			}
		}
		#endregion //CreateTypes

		#endregion //Internal
		#endregion //Methods
	}
}
