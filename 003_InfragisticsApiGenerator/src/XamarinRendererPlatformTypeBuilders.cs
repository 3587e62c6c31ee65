/*
 * Three builders, one each for UWP, iOS and Android, subclass XamarinRendererNativeTypeBuilder and
 * build Roslyn syntax for Xamarin.Forms renderer types. Each one passes a platform-specific
 * widget-namespace attribute type to the base constructor. Each overrides the hooks that build the
 * fully qualified Xamarin.Forms.Platform.<platform> ElementChangedEventArgs<T> and
 * ViewRenderer<TElement, TNative> names. Android also threads an Android context into factory
 * lambdas, native element construction, adapter creation and collection-change handling for
 * elements that IsWidgetElement reports as widgets.
 */
using System.Linq;
using System.Runtime.CompilerServices;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

using RoslynExtensions;

namespace Infragistics.ApiGenerator
{
	internal class XamarinRendererUWPTypeBuilder : XamarinRendererNativeTypeBuilder
	{
		internal XamarinRendererUWPTypeBuilder(XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator)
			: base(xfGenerator, nativeGenerator, typeof(XamWrapperUwpWidgetNamespaceAttribute))
		{ }

		/// <summary>
		/// Built once as a static field and returned by RendererAttributeType. It is the fully
		/// qualified name Xamarin.Forms.Platform.UWP.ExportRendererAttribute, nested left to right:
		/// ((((Xamarin).Forms).Platform).UWP).ExportRendererAttribute.
		/// </summary>
		internal static readonly NameSyntax UWPXamarinRendererAttributeType = SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Xamarin"), SyntaxFactory.IdentifierName("Forms")), SyntaxFactory.IdentifierName("Platform")), SyntaxFactory.IdentifierName("UWP")), SyntaxFactory.IdentifierName("ExportRendererAttribute"));

		#region Create Methods
		protected override TypeSyntax CreateElementChangedEventArgsType(TypeSyntax elementType)
		{
			// For an elementType of Foo this yields
			// Xamarin.Forms.Platform.UWP.ElementChangedEventArgs<Foo>, with Foo as the single type
			// argument.
			return SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Xamarin"), SyntaxFactory.IdentifierName("Forms")), SyntaxFactory.IdentifierName("Platform")), SyntaxFactory.IdentifierName("UWP")), SyntaxFactory.GenericName(SyntaxFactory.Identifier("ElementChangedEventArgs"), SyntaxFactory.TypeArgumentList(SyntaxFactory.SingletonSeparatedList(elementType))));
		}

		protected override NameSyntax CreateViewRendererType(TypeSyntax elementType, TypeSyntax nativeType)
		{
			// The two type arguments go in the order element, then native. For example, XfChart
			// and NativeChart give Xamarin.Forms.Platform.UWP.ViewRenderer<XfChart, NativeChart>.
			// Swapping them would produce a renderer over the wrong pair.
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.QualifiedName(
								SyntaxFactory.IdentifierName("Xamarin"),
								SyntaxFactory.IdentifierName("Forms")),
							SyntaxFactory.IdentifierName("Platform")),
						SyntaxFactory.IdentifierName("UWP")),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("ViewRenderer"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[] {
									elementType,
									nativeType
								}))));
		}

		#endregion // Create Methods

		/// <summary>
		/// Of these three builders, only the UWP one overrides the renderer attribute name.
		/// </summary>
		protected override NameSyntax RendererAttributeType
		{
			get { return UWPXamarinRendererAttributeType; }
		}
	}

	internal class XamarinRendererIOSTypeBuilder : XamarinRendererNativeTypeBuilder
	{
		internal XamarinRendererIOSTypeBuilder(XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator)
			: base(xfGenerator, nativeGenerator, typeof(XamWrapperIOSWidgetNamespaceAttribute))
		{ }

		#region Create Methods

		protected override TypeSyntax CreateElementChangedEventArgsType(TypeSyntax elementType)
		{
			// This has the same shape as the UWP version, with iOS as the platform segment.
			return SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Xamarin"), SyntaxFactory.IdentifierName("Forms")), SyntaxFactory.IdentifierName("Platform")), SyntaxFactory.IdentifierName("iOS")), SyntaxFactory.GenericName(SyntaxFactory.Identifier("ElementChangedEventArgs"), SyntaxFactory.TypeArgumentList(SyntaxFactory.SingletonSeparatedList(elementType))));
		}

		protected override NameSyntax CreateViewRendererType(TypeSyntax elementType, TypeSyntax nativeType)
		{
			// This uses the same element-then-native argument order as the UWP builder, under the
			// iOS namespace.
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.QualifiedName(
								SyntaxFactory.IdentifierName("Xamarin"),
								SyntaxFactory.IdentifierName("Forms")),
							SyntaxFactory.IdentifierName("Platform")),
						SyntaxFactory.IdentifierName("iOS")),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("ViewRenderer"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[] {
									elementType,
									nativeType
								}))));
		}

		#endregion // Create Methods
	}

	internal class XamarinRendererAndroidTypeBuilder : XamarinRendererNativeTypeBuilder
	{
		internal XamarinRendererAndroidTypeBuilder(XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator)
			: base(xfGenerator, nativeGenerator, typeof(XamWrapperAndroidWidgetNamespaceAttribute))
		{ }

		#region Create Methods

		protected override TypeSyntax CreateElementChangedEventArgsType(TypeSyntax elementType)
		{
			// This builds Xamarin.Forms.Platform.Android.ElementChangedEventArgs<elementType>,
			// nested the same way as the other platforms.
			return SyntaxFactory.QualifiedName(
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.IdentifierName("Xamarin"), 
							SyntaxFactory.IdentifierName("Forms")), 
						SyntaxFactory.IdentifierName("Platform")), 
					SyntaxFactory.IdentifierName("Android")), 
				SyntaxFactory.GenericName(SyntaxFactory.Identifier("ElementChangedEventArgs"), SyntaxFactory.TypeArgumentList(SyntaxFactory.SingletonSeparatedList(elementType))));
		}

		protected override ExpressionStatementSyntax CreateFactoryCreateMethod(INamedTypeSymbol symbol, bool isNativeToXf, TypeSyntax sourceType, TypeSyntax targetType, ArgumentListSyntax constructorArgs = null, ParameterListSyntax funcParameters = null)
		{
			// above the argument list created there existsa static helper method that gets the current context and should be used for widget-based classes
			// since the expression parser does not know about this method we pass it as a constructor argument for widgets
			if (!isNativeToXf)
			{
				// When the target is not native-to-XF, the factory lambda gains a trailing
				// parameter named c. A null parameter list starts out empty, so the parameter is
				// always appended after any that already exist.
				funcParameters = (funcParameters ?? SyntaxFactory.ParameterList()).AddParameters(SyntaxFactory.Parameter(SyntaxFactory.Identifier("c")));

				// Only widget elements get the constructor argument (ContextType)c, appended after
				// any existing arguments. Other elements still get the c parameter but pass
				// nothing from it.
				if (this.IsWidgetElement(symbol))
					constructorArgs = (constructorArgs ?? SyntaxFactory.ArgumentList()).AddArguments(
						SyntaxFactory.Argument(SyntaxFactory.CastExpression(XamarinAndroidTypeBuilder.ContextType, SyntaxFactory.IdentifierName("c"))));
			}

			// The possibly extended argument and parameter lists are handed to the base builder,
			// which produces the final statement.
			return base.CreateFactoryCreateMethod(symbol, isNativeToXf, sourceType, targetType, constructorArgs, funcParameters);
		}

		protected override ExpressionSyntax CreateNativeElementExpression(TypeSyntax nativeType)
		{
			// This emits new nativeType(Context), reading Context through the native this/base
			// member access, so an Android native view is built with the renderer's context.
			return SyntaxFactory.ObjectCreationExpression(nativeType).WithArgumentList(GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateThisOrBaseMemberAccess("Context", true)));
		}

		/// <summary>
		/// This uses the same element-then-native argument order as the UWP and iOS builders, under
		/// the Android namespace.
		/// </summary>
		protected override NameSyntax CreateViewRendererType(TypeSyntax elementType, TypeSyntax nativeType)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.QualifiedName(
								SyntaxFactory.IdentifierName("Xamarin"),
								SyntaxFactory.IdentifierName("Forms")),
							SyntaxFactory.IdentifierName("Platform")),
						SyntaxFactory.IdentifierName("Android")),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("ViewRenderer"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[] {
									elementType,
									nativeType
								}))));
		}

		protected internal override ArgumentSyntax[] GetAdapterCreateArguments(INamedTypeSymbol adapterClassSymbol, INamedTypeSymbol collectionItemType, bool isCreatingXf, ArgumentSyntax[] arguments)
		{
			// When creating the native side for a widget adapter, this appends the native element
			// field's Context as the last argument. Concat keeps the caller's arguments first, in
			// their original order.
			if (!isCreatingXf && this.IsWidgetElement(adapterClassSymbol))
				return arguments.Concat(new ArgumentSyntax[] { SyntaxFactory.Argument(GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess(NativeElementFieldName, isNative: true), "Context")), }).ToArray();

			// XF-side creation and non-widget adapters fall through to the base arguments
			// unchanged.
			return base.GetAdapterCreateArguments(adapterClassSymbol, collectionItemType, isCreatingXf, arguments);
		}

		protected internal override ExpressionSyntax GetOnXfCollectionPropertyChangedContext(INamedTypeSymbol symbol, INamedTypeSymbol collectionItemType)
		{
			// For widget elements, the context is the Context of the native element field.
			if (this.IsWidgetElement(symbol))
				return GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess(NativeElementFieldName, isNative: true), "Context");

			// For non-widget elements, the base builder's context expression is used.
			return base.GetOnXfCollectionPropertyChangedContext(symbol, collectionItemType);
		}
		#endregion // Create Methods
	}
}
