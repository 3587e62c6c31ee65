/*
 * Adapts the Xamarin native API generator to Android by supplying Android-specific values for the
 * hooks the base class defines. These include the platform name, the attribute types to look for,
 * the type builder, and which property types count as pixel based. Fonts are exposed as three
 * split properties: family, size and style. Each split property is emitted as Roslyn syntax that
 * calls static getters and setters on AndroidAPIConverter. The constructor looks up the portable
 * Thickness type once, and the pixel-based type check reads that stored symbol.
 */
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;

namespace Infragistics.ApiGenerator
{
    internal class XamarinAndroidApiGenerator : XamarinNativeApiGenerator
    {
        #region Members

        /// <summary>
        /// These suffixes name the split font properties. The same constants feed both the
        /// SplitFont*Suffix overrides and the SplitPropertyItemDefinition names, which keeps the
        /// two in step.
        /// </summary>
        private const string FontFamilySuffix = "FontFamily";
        private const string FontSizeSuffix = "FontSize";
        private const string FontStyleSuffix = "FontStyle";

        /// <summary>
        /// Set once in the constructor. Roslyn's GetTypeByMetadataName yields null when the
        /// compilation has no such type or finds it ambiguous.
        /// </summary>
        private readonly Microsoft.CodeAnalysis.INamedTypeSymbol InternalThicknessType;

        #endregion // Members

        #region Properties

        /// <summary>
        /// Syntax for the Android typeface style enum type. The four member-access expressions
        /// below are built from it and returned through the SplitFontStyle* overrides.
        /// </summary>
        internal static readonly NameSyntax FontStyleType = SyntaxFactory.ParseName("Android.Graphics.TypefaceStyle");
        /// <summary>
        /// The base class's "none" style corresponds to the enum member named Normal.
        /// </summary>
        internal static readonly ExpressionSyntax FontStyleNone = FontStyleType.CreateSimpleMemberAccess("Normal");
        internal static readonly ExpressionSyntax FontStyleBold = FontStyleType.CreateSimpleMemberAccess("Bold");
        internal static readonly ExpressionSyntax FontStyleItalic = FontStyleType.CreateSimpleMemberAccess("Italic");
        internal static readonly ExpressionSyntax FontStyleBoldItalic = FontStyleType.CreateSimpleMemberAccess("BoldItalic");

        protected override string PlatformName { get { return "Xamarin Android"; } }

        protected override string SplitFontFamilyPropertySuffix { get { return FontFamilySuffix; } }
        protected override string SplitFontSizePropertySuffix { get { return FontSizeSuffix; } }
        protected override string SplitFontStylePropertySuffix { get { return FontStyleSuffix; } }
        protected override ExpressionSyntax SplitFontStyleNone { get { return FontStyleNone; } }
        protected override ExpressionSyntax SplitFontStyleBold { get { return FontStyleBold; } }
        protected override ExpressionSyntax SplitFontStyleItalic { get { return FontStyleItalic; } }
        protected override ExpressionSyntax SplitFontStyleBoldItalic { get { return FontStyleBoldItalic; } }

        #endregion // Properties;

        #region Methods

        #region Public Methods

        /// <summary>
        /// Base construction must finish first, because the Thickness lookup reads
        /// this.Compilation.
        /// </summary>
        internal XamarinAndroidApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
            this.InternalThicknessType = this.Compilation.GetTypeByMetadataName("Infragistics.Portable.Graphics.Media.Thickness");
        }

        #endregion // Public Methods

        #region Private/Internal Methods

        /// <summary>
        /// Builds an invocation of Infragistics.Controls.AndroidAPIConverter.&lt;name&gt; with no
        /// arguments. Callers attach arguments with WithArgumentList. For example, "GetFontSize"
        /// gives Infragistics.Controls.AndroidAPIConverter.GetFontSize().
        /// </summary>
        private static InvocationExpressionSyntax CreateAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.QualifiedName(
                        SyntaxFactory.IdentifierName("Infragistics"),
                        SyntaxFactory.IdentifierName("Controls")),
                    SyntaxFactory.IdentifierName("AndroidAPIConverter")),
                SyntaxFactory.IdentifierName(apiConverterMethodName)));
        }

        /// <summary>
        /// Same pattern as CreateAPIConverterInvocation, but it targets
        /// Infragistics.XamarinForms.Controls.PlatformAPIConverter. It is used only to convert the
        /// style value between the Xamarin.Forms form and the Android form.
        /// </summary>
        private static InvocationExpressionSyntax CreatePlatformAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.QualifiedName(
                        SyntaxFactory.QualifiedName(
                            SyntaxFactory.IdentifierName("Infragistics"),
                            SyntaxFactory.IdentifierName("XamarinForms")),
                        SyntaxFactory.IdentifierName("Controls")),
                    SyntaxFactory.IdentifierName("PlatformAPIConverter")),
                SyntaxFactory.IdentifierName(apiConverterMethodName)));
        }

        /// <summary>
        /// Supplies two attribute tables, an Android-specific set and a general Xamarin set. Only
        /// the general set maps WidgetMemberName.
        /// </summary>
        internal override GeneratorAttributeInfo CreateAttributeInfo()
        {
            return new GeneratorAttributeInfo(
                new Tuple<GeneratorAttribute, Type>[]
                {
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(XamAndroidWidgetNamespaceAttribute)),
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(XamAndroidSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(XamAndroidWidgetAttribute)),
                },
                new Tuple<GeneratorAttribute, Type>[]
                {
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(NativeWidgetNamespaceAttribute)),
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(XamSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.WidgetMemberName, typeof(XamWidgetMemberNameAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(XamWidgetAttribute)),
                });
        }

        /// <summary>
        /// Defines the family, size and style split items in that order. Each getter passes the
        /// property expression p plus the item's default for its own part. Each setter passes p,
        /// the new value e and the defaults of the other two parts, then assigns the call's result
        /// back to p. For example, setting the size emits p = AndroidAPIConverter.SetFontSize(p, e,
        /// defaultFamily, defaultStyle). The style type is parsed by name as an enum rather than
        /// resolved from the compilation.
        /// </summary>
        protected override ImmutableArray<SplitPropertyItemDefinition> CreateFontSplitPropertyItems()
        {
            return ImmutableArray<SplitPropertyItemDefinition>.Empty
                .AddRange(
                    new SplitPropertyItemDefinition(FontFamilySuffix,
                        "Returns or sets the font family for the {0}.",
                        IGTypeSymbol.FromType(Compilation.GetTypeByMetadataName("System.String"), this),
                        (o, p, s) =>
                        {
                            // The lambdas cast s to FontSplitPropertyItem, so these definitions
                            // apply only to items of that type. Any other type would throw
                            // InvalidCastException.
                            return CreateAPIConverterInvocation("GetFontFamily")
                                .WithArgumentList(new ExpressionSyntax[] {p, ((FontSplitPropertyItem)s).DefaultFontFamily}.ToArgumentList());
                        },
                        (o, p, s, e) =>
                        {
                            // The argument order is (property, value, size default, style
                            // default). It must match the SetFontFamily signature on the
                            // converter.
                            return CreateAPIConverterInvocation("SetFontFamily")
                                .WithArgumentList(new ExpressionSyntax[] { p, e, ((FontSplitPropertyItem)s).DefaultFontSize, ((FontSplitPropertyItem)s).DefaultFontStyle }
                                .ToArgumentList())
                                .AssignTo(p);
                        },
                        xamarinFormInfo: new XamarinFormSplitPropertyItemInfo("FontFamily")),
                    new SplitPropertyItemDefinition(FontSizeSuffix,
                        "Returns or sets the font size for the {0}.",
                        IGTypeSymbol.FromType(Compilation.GetTypeByMetadataName("System.Double"), this),
                        (o, p, s) =>
                        {
                            // The size item also carries SplitPropertyItemFlags.SpPixelBased. That
                            // marks it for the pixel-based handling that
                            // IsValidPixelBasedPropertyType governs.
                            return CreateAPIConverterInvocation("GetFontSize")
                                .WithArgumentList(new ExpressionSyntax[] { p, ((FontSplitPropertyItem)s).DefaultFontSize }.ToArgumentList());
                        },
                        (o, p, s, e) =>
                        {
                            // The other two defaults are passed as family then style, which
                            // differs from the order the family and style setters use.
                            return CreateAPIConverterInvocation("SetFontSize")
                                .WithArgumentList(new ExpressionSyntax[] { p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontStyle }
                                .ToArgumentList())
                                .AssignTo(p);
                        },
                        flags: SplitPropertyItemFlags.SpPixelBased,
                        xamarinFormInfo: new XamarinFormSplitPropertyItemInfo("FontSize")),
                    new SplitPropertyItemDefinition(FontStyleSuffix,
                        "Returns or sets the font style for the {0}.",
                        IGTypeSymbol.FromType(SyntaxFactory.ParseTypeName("Android.Graphics.TypefaceStyle"), Microsoft.CodeAnalysis.TypeKind.Enum),
                        (o, p, s) =>
                        {
                            // Unlike family and size, the style item maps to the Xamarin.Forms
                            // property FontAttributes rather than a property of the same name. Its
                            // values therefore pass through PlatformAPIConverter.ToTypefaceStyle
                            // and ToFontAttributes, fed with the argument list p.
                            return CreateAPIConverterInvocation("GetFontStyle")
                                .WithArgumentList(new ExpressionSyntax[] { p, ((FontSplitPropertyItem)s).DefaultFontStyle }.ToArgumentList());
                        },
                        (o, p, s, e) =>
                        {
                            // The defaults for the other two parts are passed as family then size.
                            return CreateAPIConverterInvocation("SetFontStyle")
                                .WithArgumentList(new ExpressionSyntax[] { p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontSize }
                                .ToArgumentList())
                                .AssignTo(p);
                        },
                        xamarinFormInfo: new XamarinFormSplitPropertyItemInfo("FontAttributes",
                            convertXfToNative: (t, p) => CreatePlatformAPIConverterInvocation("ToTypefaceStyle").WithArgumentList(p.ToArgumentList()), 
                            convertNativeToXf: (t, p) => CreatePlatformAPIConverterInvocation("ToFontAttributes").WithArgumentList(p.ToArgumentList()))));
        }

        /// <summary>
        /// Returns a new Android type builder on each call, passing this generator so the builder
        /// can reach its settings.
        /// </summary>
        internal override TypeBuilderBase CreateTypeBuilder()
        {
            return new XamarinAndroidTypeBuilder(this);
        }

        /// <summary>
        /// The base rules are checked first, and anything they accept stays accepted. This override
        /// only widens the set to Int32, Double and the Thickness symbol found in the constructor.
        /// For example, a float property passes only if the base accepts it.
        /// </summary>
        internal override bool IsValidPixelBasedPropertyType(IGTypeSymbol propertyType)
        {
            if (base.IsValidPixelBasedPropertyType(propertyType))
                return true;

            return
                propertyType.SpecialType == Microsoft.CodeAnalysis.SpecialType.System_Int32 ||
                propertyType.SpecialType == Microsoft.CodeAnalysis.SpecialType.System_Double ||
                propertyType.TypeSymbol.Equals(this.InternalThicknessType);
        }
        #endregion // Private/Internal Methods

        #endregion // Methods
    }
}
