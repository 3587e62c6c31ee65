/*
 * Serves as the base for builders that emit renderer-side types. It keeps the native generator and
 * a Xamarin.Forms type builder built from the XF generator. After types are created, it adds one
 * internal static registration class to the default namespace. That class gets a static
 * constructor whose statements come from the overridable InitializeFactoryClassStaticCtor hook,
 * plus an empty internal static Init method. Members are sorted with the generator's comparer
 * before the class is added. Shared qualified syntax names for Xamarin.Forms types are also
 * exposed.
 */
using System;
using System.Collections.Generic;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;

namespace Infragistics.ApiGenerator
{
internal abstract class XamarinRendererTypeBuilder : TypeBuilderBase
{
	#region Members
	internal readonly ApiGenerator NativeGenerator;
	/// <summary>
	/// Created in the constructor from the XF generator, not passed in, so each renderer builder
	/// has its own instance.
	/// </summary>
	protected internal readonly XamarinFormsTypeBuilder XFTypeBuilder ;

	/// <summary>
	/// Appended to a type's generated name to form its renderer class name.
	/// </summary>
	internal const string RendererSuffix = "Renderer";

	/// <summary>
	/// Name of the type generated to assist with registering the XF Xplat type and native renderes 
	/// </summary>
	internal const string XamarinObjectRegistrationClassName = "XfRendererExternalObjectRegistration";

	#endregion // Members

	#region Constructor
	internal XamarinRendererTypeBuilder( XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator )
		:base( xfGenerator )
	{
		this.NativeGenerator = nativeGenerator;
		this.XFTypeBuilder = new XamarinFormsTypeBuilder( xfGenerator );
	}
	#endregion // Constructor	

	#region Methods
	#region Protected
	#region InitializeFactoryClassStaticCtor
	/// <summary>
	/// The default adds nothing, which leaves the static constructor body empty; overrides append
	/// statements, and they appear in the order added.
	/// </summary>
	protected virtual void InitializeFactoryClassStaticCtor( List<StatementSyntax> statements )
	{
	}		
	#endregion // InitializeFactoryClassStaticCtor	
	#endregion // Protected
	#region Internal
	internal override void OnAfterCreateTypes( CompilationBuilder builder )
	{
		// The class name comes from the compilation's assembly and the base name rather than being
		// used as is.
		string className = AttributeUtilities.GetUniqueAssemblyClassName( this.Generator.Compilation.Assembly, XamarinObjectRegistrationClassName );

		// create an internal static class 
		ClassDefinition factory = new ClassDefinition( SyntaxFactory.ClassDeclaration( className ).WithModifiers( GeneratorUtilities.InternalStaticTokenList ) );

		// this will hold the statements of the static ctor 
		List<StatementSyntax> ctorStatements = new List<StatementSyntax>( );		
		// The hook must run before the constructor syntax is built, because Block takes the
		// statements at that point and later additions to the list would not appear.
		this.InitializeFactoryClassStaticCtor( ctorStatements );

		// add a static ctor 
		ConstructorDeclarationSyntax ctor = SyntaxFactory.ConstructorDeclaration( className )
			.WithModifiers( GeneratorUtilities.StaticTokenList )
			.WithBody( SyntaxFactory.Block( ctorStatements ) );
		factory.Constructors.Add( new MemberDeclarationItem( className, ctor, null ) );

		// add an Init() method with an empty body
		MethodDeclarationSyntax m_Init = SyntaxFactory.MethodDeclaration( GeneratorUtilities.Void, "Init" )
			.WithModifiers( GeneratorUtilities.InternalStaticTokenList )
			.WithBody( SyntaxFactory.Block( ) );
		// Calling this empty method is enough to make C# run the class's static constructor first,
		// executing the registration statements.
		factory.Methods.Add( new MemberDeclarationItem( "Init", m_Init, null ) );		

		// sort the members in the class 
		factory.SortMembers( this.Generator.MemberItemComparer );

		// add the type to the assembly in the default namespace
		builder.AddType(
			this.DefaultNamespace,
			factory.CreateType( false ),
			GeneratedTypeKind.InternalPartialType );
		// The base handling runs only after the registration class has been added to the builder.
		base.OnAfterCreateTypes( builder );
	}
	#endregion // Internal
	#endregion // Methods

	#region XF Names

	/// <summary>
	/// Holds the fully qualified name Xamarin.Forms.ExportRendererAttribute, built once and shared
	/// by all builders.
	/// </summary>
	internal static readonly NameSyntax XamarinRendererAttributeType = SyntaxFactory.QualifiedName(
		SyntaxFactory.QualifiedName( SyntaxFactory.IdentifierName( "Xamarin" ),
		SyntaxFactory.IdentifierName( "Forms" ) ), SyntaxFactory.IdentifierName( "ExportRendererAttribute" ) );

	internal static readonly NameSyntax RenderWithAttributeType = SyntaxFactory.QualifiedName(
	SyntaxFactory.QualifiedName( SyntaxFactory.IdentifierName( "Xamarin" ),
		SyntaxFactory.IdentifierName( "Forms" ) ), SyntaxFactory.IdentifierName( "RenderWithAttribute" ) );

	/// <summary>
	/// Holds the fully qualified name Xamarin.Forms.Element, used wherever the Forms element base
	/// type must be referenced.
	/// </summary>
	internal static readonly NameSyntax XFElementType = SyntaxFactory.QualifiedName(
		SyntaxFactory.QualifiedName( SyntaxFactory.IdentifierName( "Xamarin" ),
		SyntaxFactory.IdentifierName( "Forms" ) ), SyntaxFactory.IdentifierName( "Element" ) );

	#endregion // XF Names
}
}
