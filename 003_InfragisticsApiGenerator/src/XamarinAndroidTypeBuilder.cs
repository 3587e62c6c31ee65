/*
 * Adapts the Xamarin native type builder to generate Android wrappers. For widget elements it adds
 * the Android view constructor set, appends an Android Context parameter to generated constructors
 * and forwards it to their base initializers, and builds wrapper objects with the application
 * Context. For properties the generator reports as pixel based, it converts values through
 * AndroidAPIConverter: setters receive ToPixelUnits(unit, value), getters are wrapped in
 * FromPixelUnits(unit, getter), and an extra public Set<Property>(unit, value) method is emitted.
 * Pixel-based method parameters are only logged as errors; the generated method is still kept.
 */
using System;
using System.Linq;
using Infragistics.ApiGenerator.NodeConverters.Xamarin;
using System.Diagnostics.CodeAnalysis;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using Microsoft.CodeAnalysis.Editing;
using Microsoft.CodeAnalysis.Formatting;
using Microsoft.CodeAnalysis.Simplification;

using WorkspaceGeneration;

using Infragistics.ApiGenerator.Reflection;

using CS = Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Each override first checks IsWidgetElement or a pixel-based type and otherwise defers to
    /// XamarinNativeTypeBuilder, so non-widget, non-pixel members are generated exactly as the base
    /// builds them.
    /// </summary>
    internal class XamarinAndroidTypeBuilder : XamarinNativeTypeBuilder
    {
        /// <summary>
        /// Builds global::Android.Content.Context as syntax; the Simplifier annotation is attached
        /// only to the alias-qualified global::Android part, not to the whole name. It is the type
        /// of every context parameter added below.
        /// </summary>
        internal static readonly TypeSyntax ContextType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(
                SyntaxFactory.AliasQualifiedName(
                    SyntaxFactory.IdentifierName(
                        CS.SyntaxFactory.Token(SyntaxKind.GlobalKeyword)), SyntaxFactory.IdentifierName("Android")).WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation),
                    SyntaxFactory.IdentifierName("Content")),
                SyntaxFactory.IdentifierName("Context"));
        /// <summary>
        /// global::Android.Util.IAttributeSet, the type of the attrs parameter in the three XML
        /// inflation constructors.
        /// </summary>
        internal static readonly TypeSyntax IAttributeSetType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(
                SyntaxFactory.AliasQualifiedName(
                    SyntaxFactory.IdentifierName(
                        CS.SyntaxFactory.Token(SyntaxKind.GlobalKeyword)), SyntaxFactory.IdentifierName("Android")).WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation),
                    SyntaxFactory.IdentifierName("Util")),
                SyntaxFactory.IdentifierName("IAttributeSet"));
        /// <summary>
        /// global::Android.Runtime.JniHandleOwnership, the type of the transfer parameter in the
        /// protected JNI handle constructor.
        /// </summary>
        internal static readonly TypeSyntax JniHandleOwnershipType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(
                SyntaxFactory.AliasQualifiedName(
                    SyntaxFactory.IdentifierName(
                        CS.SyntaxFactory.Token(SyntaxKind.GlobalKeyword)), SyntaxFactory.IdentifierName("Android")).WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation),
                    SyntaxFactory.IdentifierName("Runtime")),
                SyntaxFactory.IdentifierName("JniHandleOwnership"));

        /// <summary>
        /// Static method names on AndroidAPIConverter: ToPixelUnits wraps values going into a
        /// setter, FromPixelUnits wraps values a getter returns.
        /// </summary>
        private const string FromPixelUnitsMethodName = "FromPixelUnits";
        private const string ToPixelUnitsMethodName = "ToPixelUnits";

        /// <summary>
        /// global::Xamarin.Forms.Forms, built the same way as the Android type names; its only use
        /// in this class is FormsContextExpression.
        /// </summary>
        private static readonly TypeSyntax FormsType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(
                SyntaxFactory.AliasQualifiedName(
                    SyntaxFactory.IdentifierName(
                        CS.SyntaxFactory.Token(SyntaxKind.GlobalKeyword)), SyntaxFactory.IdentifierName("Xamarin")).WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation),
                    SyntaxFactory.IdentifierName("Forms")),
                SyntaxFactory.IdentifierName("Forms"));
        /// <summary>
        /// Member access Forms.Context on the type above.
        /// </summary>
        private static readonly MemberAccessExpressionSyntax FormsContextExpression = GeneratorUtilities.CreateSimpleMemberAccess(FormsType, "Context");

        /// <summary>
        /// global::Android.App.Application, the receiver of AndroidContextExpression.
        /// </summary>
        private static readonly TypeSyntax AndroidApplicationType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(
                SyntaxFactory.AliasQualifiedName(
                    SyntaxFactory.IdentifierName(
                        CS.SyntaxFactory.Token(SyntaxKind.GlobalKeyword)), SyntaxFactory.IdentifierName("Android")).WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation),
                    SyntaxFactory.IdentifierName("App")),
                SyntaxFactory.IdentifierName("Application"));
        /// <summary>
        /// Application.Context expression passed as the second constructor argument whenever a
        /// widget wrapper is created, both in the factory lambda and in the CreateExternalObject
        /// method body.
        /// </summary>
        private static readonly MemberAccessExpressionSyntax AndroidContextExpression = GeneratorUtilities.CreateSimpleMemberAccess(AndroidApplicationType, "Context");

        /// <summary>
        /// Parsed without a global:: prefix, so in generated code this name resolves through the
        /// generated file's usings and namespace.
        /// </summary>
        private static readonly NameSyntax AndroidApiConverterType = SyntaxFactory.ParseName("Infragistics.Controls.AndroidAPIConverter");
        /// <summary>
        /// Also parsed without global::; used both as the unit parameter type of the Set methods
        /// and as the receiver of the Sp and Dip members passed to the converter.
        /// </summary>
        private static readonly NameSyntax AndroidComplexUnitType = SyntaxFactory.ParseName("Android.Util.ComplexUnitType");

        /// <summary>
        /// Forwards the generator unchanged; all pixel-type lookups and error logging go through
        /// this.Generator.
        /// </summary>
        public XamarinAndroidTypeBuilder( XamarinAndroidApiGenerator generator )
            : base( generator )
        {
        }

        /// <summary>
        /// For widget elements, adds four constructors through AddMultiplePrimaryConstructors:
        /// (context, attrs), (context, attrs, defStyle), (context, attrs, defStyleAttr,
        /// defStyleRes) and (javaReference, transfer). Each tuple holds the parameter list, an
        /// argument list that passes the same names on in the same order, the modifiers and the doc
        /// comment. Non-widget types skip straight to the base implementation.
        /// </summary>
        protected override void AddPrimaryClassConstructors( ClassDefinition definition, INamedTypeSymbol symbol, GeneratorTypeInfo baseTypeInfo, GeneratorTypeInfo typeInfo, NameSyntax internalObjectFullType )
        {
            if ( this.IsWidgetElement( symbol ) )
            {
                // Abstract widgets get protected inflation constructors and concrete ones public;
                // the JNI constructor below is protected in both cases.
                var mods = symbol.IsAbstract
                    ? GeneratorUtilities.ProtectedTokenList
                    : GeneratorUtilities.PublicTokenList;

                // Doc comments are built inside out: CreateSingleLineComment makes the summary,
                // and each AddParam wraps the result, so params appear in the order context,
                // attrs, then the style params.
                this.AddMultiplePrimaryConstructors( definition, symbol, baseTypeInfo, typeInfo, internalObjectFullType,
                    Tuple.Create<ParameterListSyntax, ArgumentListSyntax, SyntaxTokenList, DocumentationCommentTriviaSyntax>(
                        GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter( "context", XamarinAndroidTypeBuilder.ContextType ),
                            GeneratorUtilities.ToParameter( "attrs", XamarinAndroidTypeBuilder.IAttributeSetType )),
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.IdentifierName( "context" ),
                            SyntaxFactory.IdentifierName( "attrs" ) ),
                        mods,
                        DocumentCommentUtilities.AddParam(
                            DocumentCommentUtilities.AddParam(
                                DocumentCommentUtilities.CreateSingleLineComment(
                                    DocumentCommentUtilities.CreateLiteral( "A constructor that is called when inflating the " + typeInfo.Name + " from XML." ) ),
                                    "context", DocumentCommentUtilities.CreateLiteral( "The Context the view is running in, through which it can access the current theme, resources, etc." ) ),
                                    "attrs", DocumentCommentUtilities.CreateLiteral( "The attributes of the XML tag that is inflating the view." ) )
                        ),
                    Tuple.Create<ParameterListSyntax, ArgumentListSyntax, SyntaxTokenList, DocumentationCommentTriviaSyntax>(
                        GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter( "context", XamarinAndroidTypeBuilder.ContextType ),
                            GeneratorUtilities.ToParameter( "attrs", XamarinAndroidTypeBuilder.IAttributeSetType ),
                            GeneratorUtilities.ToParameter( "defStyle", GeneratorUtilities.Int )
                        ),
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.IdentifierName( "context" ),
                            SyntaxFactory.IdentifierName( "attrs" ),
                            SyntaxFactory.IdentifierName( "defStyle" )
                        ),
                        mods,
                        DocumentCommentUtilities.AddParam(
                            DocumentCommentUtilities.AddParam(
                                DocumentCommentUtilities.AddParam(
                                    DocumentCommentUtilities.CreateSingleLineComment(
                                        DocumentCommentUtilities.CreateLiteral( "A constructor used to perform inflation from XML and apply a class-specific base style from a theme attribute" ) ),
                                        "context", DocumentCommentUtilities.CreateLiteral( "The Context the view is running in, through which it can access the current theme, resources, etc." ) ),
                                        "attrs", DocumentCommentUtilities.CreateLiteral( "The attributes of the XML tag that is inflating the view." ) ),
                                        "defStyle", DocumentCommentUtilities.CreateLiteral( "An attribute in the current theme that contains a reference to the style resource that supplies default values for the view. Can be 0 to not look for defaults." ) )
                                ),
                    Tuple.Create<ParameterListSyntax, ArgumentListSyntax, SyntaxTokenList, DocumentationCommentTriviaSyntax>(
                        GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter( "context", XamarinAndroidTypeBuilder.ContextType ),
                            GeneratorUtilities.ToParameter( "attrs", XamarinAndroidTypeBuilder.IAttributeSetType ),
                            GeneratorUtilities.ToParameter( "defStyleAttr", GeneratorUtilities.Int ),
                            GeneratorUtilities.ToParameter( "defStyleRes", GeneratorUtilities.Int ) ),
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.IdentifierName( "context" ),
                            SyntaxFactory.IdentifierName( "attrs" ),
                            SyntaxFactory.IdentifierName( "defStyleAttr" ),
                            SyntaxFactory.IdentifierName( "defStyleRes" ) ),
                        mods,
                        DocumentCommentUtilities.AddParam(
                            DocumentCommentUtilities.AddParam(
                                DocumentCommentUtilities.AddParam(
                                    DocumentCommentUtilities.AddParam(
                                        DocumentCommentUtilities.CreateSingleLineComment(
                                        DocumentCommentUtilities.CreateLiteral( "A constructor used to perform inflation from XML and apply a class-specific base style from a theme attribute or style resource." ) ),
                                            "context", DocumentCommentUtilities.CreateLiteral( "The Context the view is running in, through which it can access the current theme, resources, etc." ) ),
                                            "attrs", DocumentCommentUtilities.CreateLiteral( "The attributes of the XML tag that is inflating the view." ) ),
                                            "defStyleAttr", DocumentCommentUtilities.CreateLiteral( "An attribute in the current theme that contains a reference to the style resource that supplies default values for the view. Can be 0 to not look for defaults." ) ),
                                            "defStyleRes", 
                                                DocumentCommentUtilities.CreateLiteral( "A resource identifier of a style resource that supplies default values for the view, used only if " ),
                                                DocumentCommentUtilities.CreateParamRef( "defStyleAttr" ),
                                                DocumentCommentUtilities.CreateLiteral( " is 0 or cannot be found in the theme. Can be 0 to not look for defaults." ) )
                                ),
                    Tuple.Create<ParameterListSyntax, ArgumentListSyntax, SyntaxTokenList, DocumentationCommentTriviaSyntax>(
                        GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter( "javaReference", GeneratorUtilities.IntPtr ),
                            GeneratorUtilities.ToParameter( "transfer", XamarinAndroidTypeBuilder.JniHandleOwnershipType ) ),
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.IdentifierName( "javaReference" ),
                            SyntaxFactory.IdentifierName( "transfer" ) ),
                        GeneratorUtilities.ProtectedTokenList,
                        DocumentCommentUtilities.AddParam(
                            DocumentCommentUtilities.AddParam(
                                DocumentCommentUtilities.CreateSingleLineComment(
                                    DocumentCommentUtilities.CreateLiteral( "A constructor used when creating managed representations of JNI objects; called by the runtime." ) ),
                                    "javaReference", DocumentCommentUtilities.CreateLiteral( "An IntPtr containing a Java Native Interface (JNI) object reference." ) ),
                                    "transfer", DocumentCommentUtilities.CreateLiteral( "A JniHandleOwnership indicating how to handle the " ), DocumentCommentUtilities.CreateParamRef( "javaReference" ), DocumentCommentUtilities.CreateLiteral( "." ) )
                                )
                );

                // A widget with no base type info gets only the four constructors above; when base
                // type info exists, the base primary constructors are added as well.
                if ( baseTypeInfo == null )
                {
                    return;
                }
            }

            base.AddPrimaryClassConstructors( definition, symbol, baseTypeInfo, typeInfo, internalObjectFullType );
        }

        /// <summary>
        /// For a widget the factory becomes (o) =&gt; new NewType((OldType)o,
        /// global::Android.App.Application.Context), so the wrapper receives the Context its widget
        /// constructors require. Other types use the base factory.
        /// </summary>
        internal override ParenthesizedLambdaExpressionSyntax CreateExternalObjectFactoryExpression( TypeSyntax oldType, TypeSyntax newType, INamedTypeSymbol symbol )
        {
            if ( this.IsWidgetElement( symbol ) )
            {
                return SyntaxFactory.ParenthesizedLambdaExpression(
                        SyntaxFactory.ObjectCreationExpression(
                            newType )
                            .WithArgumentList( GeneratorUtilities.ToArgumentList( SyntaxFactory.CastExpression( oldType, SyntaxFactory.IdentifierName( "o" ) ), XamarinAndroidTypeBuilder.AndroidContextExpression ) ) 
                    ).WithParameterList( GeneratorUtilities.ToParameterList( "o" ) );
            }

            return base.CreateExternalObjectFactoryExpression( oldType, newType, symbol );
        }

        /// <summary>
        /// Builds the method as the base does, then inspects each parameter for a pixel-based type.
        /// No unit conversion is generated for parameters.
        /// </summary>
        protected internal override MemberDeclarationItem CreateMethodItem( IMethodSymbol symbol )
        {
            MemberDeclarationItem item = base.CreateMethodItem( symbol );

            // A null item means the base produced nothing, so no parameter check or error is
            // logged for that method.
            if ( item != null )
            {
                // Handle PixelBasedType attribute on params
                // This is currently unsupported, so log an error if encountered
                foreach ( var param in symbol.Parameters )
                {
                    // Passes null for the split-property info because a parameter is never a split
                    // property; the parameter's own type is wrapped with IGTypeSymbol.FromType.
                    var isPixelBased = this.Generator.GetPixelBasedType( param, IGTypeSymbol.FromType( param.Type, this.Generator ), null );

                    if ( isPixelBased != null )
                    {
                        // The error is logged once per pixel-based parameter, and the unconverted
                        // method item is still returned.
                        this.Generator.LogError( param, "The Api Generator does not currently handle PixelBased attribute on parameters. It should be updated accordingly." );
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Adds a Set&lt;Name&gt;(ComplexUnitType unit, T value) method beside a pixel-based
        /// property. The property itself gets its fixed-unit conversion through the overridden
        /// GetPropertyAccessorExpressions, which the base CreatePropertyItem calls.
        /// </summary>
        protected internal override MemberDeclarationItem CreatePropertyItem( IPropertySymbol symbol, string newPropertyName, SplitPropertyItem splitPropertyItem, DocumentationCommentTriviaSyntax splitPropertyDocComment )
        {
            MemberDeclarationItem item = base.CreatePropertyItem( symbol, newPropertyName, splitPropertyItem, splitPropertyDocComment );

            // If this property is marked with PixelBased attribute
            // create an extra method that converts from proper units
            var internalPropertyType = splitPropertyItem != null
                    ? splitPropertyItem.Info.PropertyType
                    : IGTypeSymbol.FromType( symbol.Type, this.Generator );
            // The type checked for the pixel attribute is the split item's property type when one
            // exists, otherwise the symbol's own type, matching what the accessor override checks.
            var isPixelBased = this.Generator.GetPixelBasedType( symbol, internalPropertyType, splitPropertyItem );
            // Non-pixel properties return the base item untouched.
            if ( isPixelBased.HasValue )
            {
                // Static properties are reached through the containing type's name; instance
                // properties go through this.<implementation member> of the containing type.
                ExpressionSyntax implementationAccess = symbol.IsStatic
                    ? SyntaxSymbolVisitor.DefaultWithQualifiers.Visit( symbol.ContainingType )
                    : GeneratorUtilities.CreateThisOrBaseMemberAccess( TypeBuilder.GetImplementationMember( symbol.ContainingType, symbol.ContainingType ), useThisMemberAccess: true );
                ExpressionSyntax memberAccess = CreateMemberAccessExpression( symbol );
                // The caller-chosen unit is converted here: ToPixelUnits(unit, value), where unit
                // and value are the Set method's own parameter names.
                InvocationExpressionSyntax setterValue = GeneratorUtilities.CreateMethodInvocation( ToPixelUnitsMethodName, XamarinAndroidTypeBuilder.AndroidApiConverterType, SyntaxFactory.IdentifierName( "unit" ), SyntaxFactory.IdentifierName( "value" ) );
                ExpressionSyntax getter, setter;
                // Calls base rather than this on purpose: the override would wrap setterValue a
                // second time with the fixed Sp or Dip unit, producing ToPixelUnits(Dip,
                // ToPixelUnits(unit, value)). Only the setter output is used; the getter is
                // discarded.
                base.GetPropertyAccessorExpressions( symbol, internalPropertyType, splitPropertyItem, implementationAccess, memberAccess, setterValue, out getter, out setter );

                // Create a Set method
                var newMethod = SyntaxFactory.MethodDeclaration( GeneratorUtilities.Void, "Set" + newPropertyName )
                    .WithModifiers( GeneratorUtilities.PublicTokenList )
                    .WithParameterList(
                        GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter( "unit", XamarinAndroidTypeBuilder.AndroidComplexUnitType ),
                            GeneratorUtilities.ToParameter( "value", internalPropertyType.TypeSyntax ) ) )
                    .WithBody( SyntaxFactory.Block(
                        SyntaxFactory.ExpressionStatement( setter )
                    ) )
                    .WithLeadingTrivia(
                        SyntaxFactory.Trivia(
                            DocumentCommentUtilities.AddSeeAlso(
                            DocumentCommentUtilities.AddParam(
                                DocumentCommentUtilities.AddParam(
                                    DocumentCommentUtilities.CreateSingleLineComment(
                                        DocumentCommentUtilities.CreateLiteral( "Sets the " ),
                                        DocumentCommentUtilities.CreateSee( SyntaxFactory.NameMemberCref( SyntaxFactory.IdentifierName( newPropertyName ) ) ),
                                        DocumentCommentUtilities.CreateLiteral( " property to a value of the specified units." ) ),
                                    "unit", DocumentCommentUtilities.CreateLiteral( "The type of unit the value is expressed in." ) ),
                                    "value", DocumentCommentUtilities.CreateLiteral( "The value to set." ) ),
                                    SyntaxFactory.NameMemberCref( SyntaxFactory.IdentifierName( newPropertyName ) ) ) ) );

                // Rebuilds the item with the same name and its member list plus the new Set method
                // appended at the end.
                item = new MemberDeclarationItem( item.Name, item.Members.Add( newMethod ), null );
            }

            return item;
        }

        /// <summary>
        /// For widgets the generated CreateExternalObject body is return new Wrapper(this,
        /// Application.Context);, passing the internal object and the application Context.
        /// </summary>
        protected override BlockSyntax GetCreateExternalObjectMethodBody( TypeSyntax wrapperType, INamedTypeSymbol symbol )
        {
            if ( this.IsWidgetElement( symbol ) )
            {
                return SyntaxFactory.Block(
                    SyntaxFactory.ReturnStatement(
                        SyntaxFactory.ObjectCreationExpression( wrapperType )
                            .WithArgumentList( GeneratorUtilities.ToArgumentList( SyntaxFactory.ThisExpression(), XamarinAndroidTypeBuilder.AndroidContextExpression ) ) ) );
            }

            return base.GetCreateExternalObjectMethodBody( wrapperType, symbol );
        }

        /// <summary>
        /// Wraps property accessors for pixel-based values with AndroidAPIConverter conversions at
        /// a fixed unit. The order matters: the incoming setter value is wrapped before the base
        /// call because the base builds the setter from it, and the getter is wrapped after because
        /// only the base produces it.
        /// </summary>
        protected override void GetPropertyAccessorExpressions(
            ISymbol fieldOrPropertySymbol,
            IGTypeSymbol internalPropertyType,
            SplitPropertyItem splitPropertyItem,
            ExpressionSyntax implementationAccess,
            ExpressionSyntax memberAccess,
            ExpressionSyntax setterValue,
            out ExpressionSyntax getter,
            out ExpressionSyntax setter )
        {
            // Check if property is marked with PixelBased attribute
            PixelBasedType? pixelBasedType = this.Generator.GetPixelBasedType(
                fieldOrPropertySymbol,
                internalPropertyType,
                splitPropertyItem );
            // A pixel type of Sp selects ComplexUnitType.Sp and any other pixel type selects Dip;
            // unit stays null and unused when the property is not pixel based.
            string unit = pixelBasedType.HasValue
                ? pixelBasedType.Value == PixelBasedType.Sp
                    ? "Sp"
                    : "Dip"
                : null;

            // For a Dip property the value passed to the base becomes
            // ToPixelUnits(ComplexUnitType.Dip, value), so the implementation always stores
            // pixels.
            if ( pixelBasedType.HasValue )
            {
                // Convert the value that will be set to pixels
                setterValue = GeneratorUtilities.CreateMethodInvocation( ToPixelUnitsMethodName, XamarinAndroidTypeBuilder.AndroidApiConverterType,
                    GeneratorUtilities.CreateSimpleMemberAccess( XamarinAndroidTypeBuilder.AndroidComplexUnitType, unit ),
                    setterValue );
            }

            // Use base method to generate the setter and getters
            base.GetPropertyAccessorExpressions( fieldOrPropertySymbol, internalPropertyType, splitPropertyItem, implementationAccess, memberAccess, setterValue, out getter, out setter );

            // The base getter expression g becomes FromPixelUnits(ComplexUnitType.Dip, g),
            // converting stored pixels back to the declared unit.
            if ( pixelBasedType.HasValue )
            {
                // Convert the return value from pixels to the requested unis
                getter = GeneratorUtilities.CreateMethodInvocation( FromPixelUnitsMethodName, XamarinAndroidTypeBuilder.AndroidApiConverterType,
                    GeneratorUtilities.CreateSimpleMemberAccess( XamarinAndroidTypeBuilder.AndroidComplexUnitType, unit ),
                    getter );
            }
        }

        /// <summary>
        /// For constructors of widget types, appends a context parameter, documents it, and
        /// forwards it as the last initializer argument. ctor.Initializer is used without a null
        /// check here, so the base must already have produced an initializer.
        /// </summary>
        protected override ConstructorDeclarationSyntax InitializeConstructor( IMethodSymbol symbol, ConstructorDeclarationSyntax ctor )
        {
            ctor = base.InitializeConstructor( symbol, ctor );
            
            // Add Context param to widget elements
            if ( this.IsWidgetElement( symbol.ContainingType ) )
            {
                // The parameter is appended last, so the forwarded argument below must also be
                // last for the positions to line up.
                ctor = ctor.AddParameterListParameters( GeneratorUtilities.ToParameter( "context", XamarinAndroidTypeBuilder.ContextType ) );

                // Only the first structured leading trivia is treated as the documentation
                // comment, and the cast assumes it is a DocumentationCommentTriviaSyntax.
                if ( ctor.HasStructuredTrivia )
                {
                    foreach ( SyntaxTrivia trivia in ctor.GetLeadingTrivia() )
                    {
                        if ( trivia.HasStructure )
                        {
                            var doc = DocumentCommentUtilities.AddParam(
                                (DocumentationCommentTriviaSyntax)trivia.GetStructure(),
                                "context", DocumentCommentUtilities.CreateLiteral( "The Context the view is running in, through which it can access the current theme, resources, etc." ) );

                            // ReplaceTrivia returns a new node while the loop still enumerates the
                            // old node's trivia, so the loop breaks right after one replacement.
                            ctor = ctor.ReplaceTrivia( trivia, CS.SyntaxFactory.Trivia( doc ) );
                            break;
                        }
                    }
                }

                // For example, ctor(int x) : base(x) becomes ctor(int x, Context context) :
                // base(x, context).
                ctor = ctor
                    .WithInitializer(
                        ctor.Initializer.AddArgumentListArguments( SyntaxFactory.Argument( SyntaxFactory.IdentifierName( "context" ) ) ) );
            }

            return ctor;
        }

        /// <summary>
        /// Adds a trailing context parameter to widget primary constructors and makes sure it
        /// reaches the base constructor. Unlike InitializeConstructor, this handles a missing
        /// initializer.
        /// </summary>
        protected override ConstructorDeclarationSyntax InitializePrimaryClassConstructor( ConstructorDeclarationSyntax ctor, INamedTypeSymbol symbol, bool isBaseConstructor, CS.Syntax.ExpressionSyntax implementationExpressionForBody )
        {
            ctor = base.InitializePrimaryClassConstructor( ctor, symbol, isBaseConstructor, implementationExpressionForBody );
            
            // Add Context param to widget elements
            if ( this.IsWidgetElement( symbol ) )
            {
                ctor = ctor.AddParameterListParameters( GeneratorUtilities.ToParameter( "context", XamarinAndroidTypeBuilder.ContextType ) );

                // With no initializer, : base(context) is created, so a parameterless ctor()
                // becomes ctor(Context context) : base(context).
                if ( ctor.Initializer == null )
                {
                    ctor = ctor.WithInitializer(
                        CS.SyntaxFactory.ConstructorInitializer(
                            SyntaxKind.BaseConstructorInitializer,
                            GeneratorUtilities.ToArgumentList( SyntaxFactory.IdentifierName( "context" ) ) ) );
                }
                else
                {
                    // With an existing initializer, context is appended last, so : base(impl)
                    // becomes : base(impl, context).
                    ctor = ctor
                        .WithInitializer(
                            ctor.Initializer.AddArgumentListArguments( SyntaxFactory.Argument( SyntaxFactory.IdentifierName( "context" ) ) ) );
                }
            }

            return ctor;
        }
    }
}
