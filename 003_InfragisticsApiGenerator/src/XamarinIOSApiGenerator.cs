/*
 * Configures generation of Xamarin iOS wrappers, above all how one font property is split into
 * separate Font, FontFamily, FontSize and FontStyle properties. The base class calls
 * CreateFontSplitPropertyItems once from its constructor. It later passes those items, with the
 * suffixes returned by the SplitFont*PropertySuffix overrides, to
 * SplitPropertyUtilities.WithDefaultValues. Each item carries generated getter and setter code
 * that calls Infragistics.Controls.IOSAPIConverter. Three of the four also carry a host property
 * mapping, whose conversions call Infragistics.XamarinForms.Controls.PlatformAPIConverter.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Defines an ApiGenerator specific to Xamarin iOS.
    /// </summary>
    internal class XamarinIOSApiGenerator : XamarinNativeApiGenerator
    {
        /// <summary>
        /// Parsed once as a static name. The four member accesses below are built from it, giving
        /// Infragistics.Controls.TypefaceStyle.Normal, .Bold, .Italic and .BoldItalic.
        /// </summary>
        internal static readonly NameSyntax FontStyleType = SyntaxFactory.ParseName("Infragistics.Controls.TypefaceStyle");
        /// <summary>
        /// Returned by the SplitFontStyle* overrides. The base passes all four to
        /// GeneratorUtilities.GetDefaultStyle when it builds the default style for a split font.
        /// </summary>
        internal static readonly ExpressionSyntax FontStyleNone = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Normal");
        internal static readonly ExpressionSyntax FontStyleBold = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Bold");
        internal static readonly ExpressionSyntax FontStyleItalic = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Italic");
        internal static readonly ExpressionSyntax FontStyleBoldItalic = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "BoldItalic");


        /// <summary>
        /// Each suffix names one split item below and is also returned by the matching
        /// SplitFont*PropertySuffix override, so a single constant keeps both uses in step. The
        /// family and size suffixes also name the host properties; the style item's host property
        /// is FontAttributes instead.
        /// </summary>
        private const string FontFamilySuffix = "FontFamily";
        private const string FontSizeSuffix = "FontSize";
        private const string FontStyleSuffix = "FontStyle";

        internal XamarinIOSApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
        }

        /// <summary>
        /// Overridden to return Xamarin iOS specific attribute mapping.
        /// </summary>
        internal override GeneratorAttributeInfo CreateAttributeInfo()
        {
            // The first set maps the generator attributes to the XamiOS attribute types, and the
            // second maps them to the Xam attribute types. Only the second set maps
            // WidgetMemberName, and it uses NativeWidgetNamespaceAttribute for WidgetNamespace.
            return new GeneratorAttributeInfo(
                new[]
                {
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(System.Runtime.CompilerServices.XamiOSWidgetNamespaceAttribute)),
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(System.Runtime.CompilerServices.XamiOSSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(System.Runtime.CompilerServices.XamiOSWidgetAttribute))
                },
                new[]
                {
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(System.Runtime.CompilerServices.NativeWidgetNamespaceAttribute)),
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(System.Runtime.CompilerServices.XamSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.WidgetMemberName, typeof(System.Runtime.CompilerServices.XamWidgetMemberNameAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(System.Runtime.CompilerServices.XamWidgetAttribute))
                }
                );
        }

        /// <summary>
        /// Builds Infragistics.Controls.IOSAPIConverter.&lt;name&gt;() with an empty argument list,
        /// which each caller replaces through WithArgumentList. For example, GetFontSize with
        /// arguments p and 12 gives Infragistics.Controls.IOSAPIConverter.GetFontSize(p, 12).
        /// </summary>
        private static InvocationExpressionSyntax CreateAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(
                SyntaxFactory.MemberAccessExpression(
                    SyntaxKind.SimpleMemberAccessExpression,
                    SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("Controls")), SyntaxFactory.IdentifierName("IOSAPIConverter")),
                    SyntaxFactory.IdentifierName(apiConverterMethodName)
                ));
        }
        /// <summary>
        /// Same shape, but it targets Infragistics.XamarinForms.Controls.PlatformAPIConverter. In
        /// this class it is used only by the host property conversions of the size and style items.
        /// </summary>
        private static InvocationExpressionSyntax CreatePlatformAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(
                SyntaxFactory.MemberAccessExpression(
                    SyntaxKind.SimpleMemberAccessExpression,
                    SyntaxFactory.QualifiedName(
                        SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"),
                                                                                SyntaxFactory.IdentifierName("XamarinForms")), SyntaxFactory.IdentifierName("Controls")), SyntaxFactory.IdentifierName("PlatformAPIConverter")),
                    SyntaxFactory.IdentifierName(apiConverterMethodName)
                ));
        }
        internal override TypeBuilderBase CreateTypeBuilder()
        {
            return new XamarinIOSTypeBuilder(this);
        }

        /// <summary>
        /// Creates a list of font related properties that should be created for any split properties based on a split font.
        /// </summary>
        protected override ImmutableArray<SplitPropertyItemDefinition> CreateFontSplitPropertyItems()
        {
            // Runs from the base constructor, before any constructor body of this class. It may
            // therefore use only what the base has already set up, such as Compilation, plus
            // static fields, which are initialized before any instance constructor runs.
            var fontPropertyItems = ImmutableArray<SplitPropertyItemDefinition>.Empty;
            // AddRange returns a new array, so the result is assigned back. The items are added in
            // the order Font, FontFamily, FontSize, FontStyle.
            fontPropertyItems = fontPropertyItems.AddRange(
            new[] {
                                                        new SplitPropertyItemDefinition("Font", "Returns or sets the font for the {0}.",
                                                                                        IGTypeSymbol.FromType(SyntaxFactory.ParseTypeName("UIKit.UIFont"), TypeKind.Class), 
                                                                                        (o, p, s) =>
                                                                                        {
                                                                                            // The whole-font item is typed UIKit.UIFont and has
                                                                                            // no host property. Its getter emits GetUIFont(p),
                                                                                            // and unlike the other three items its lambdas never
                                                                                            // read s.
                                                                                            return CreateAPIConverterInvocation("GetUIFont")
                                                                                                    .WithArgumentList(GeneratorUtilities.ToArgumentList(p));
                                                                                        },
                                                                                        (o, p, s, e) =>
                                                                                        {
                                                                                            // The setter emits SetFont(p, e), with e the new
                                                                                            // value, and passes that call and p to
                                                                                            // GeneratorUtilities.AssignTo to form the generated
                                                                                            // statement.
                                                                                            return GeneratorUtilities.AssignTo(
                                                                                                CreateAPIConverterInvocation("SetFont")
                                                                                                    .WithArgumentList(GeneratorUtilities.ToArgumentList(p, e)), p);

                                                                                        }),
                                                        new SplitPropertyItemDefinition(FontFamilySuffix, "Returns or sets the font family for the {0}.",
                                                                                        IGTypeSymbol.FromType(Compilation.GetTypeByMetadataName(typeof(string).FullName), this), 
                                                                                        (o, p, s) =>
                                                                                        {
                                                                                            // Here, and in every getter and setter of the
                                                                                            // family, size and style items, s must be a
                                                                                            // FontSplitPropertyItem or the cast throws
                                                                                            // InvalidCastException during generation. The family
                                                                                            // getter emits GetFontFamily(p, defaultFamily).
                                                                                            return CreateAPIConverterInvocation("GetFontFamily").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontFamily));
                                                                                        },
                                                                                        (o, p, s, e) =>
                                                                                        {
                                                                                            // SetFontFamily receives p and the new family e,
                                                                                            // plus the default size and style but not the
                                                                                            // default family, which e replaces. The size and
                                                                                            // style setters follow the same rule for their own
                                                                                            // part.
                                                                                            return GeneratorUtilities.AssignTo(
                                                                                                CreateAPIConverterInvocation("SetFontFamily").WithArgumentList(GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontSize, ((FontSplitPropertyItem)s).DefaultFontStyle)), p);
                                                                                        },
                                                                                        hostProperty: new XamarinFormSplitPropertyItemInfo(FontFamilySuffix)),

                                                        new SplitPropertyItemDefinition(FontSizeSuffix, "Returns or sets the font size for the {0}.",
                                                                                        IGTypeSymbol.FromType(Compilation.GetTypeByMetadataName(typeof(double).FullName), this), 
                                                                                        (o, p, s) =>
                                                                                        {
                                                                                            // The size item is typed System.Double, resolved
                                                                                            // from the compilation like the family item's
                                                                                            // System.String. Its getter emits GetFontSize(p,
                                                                                            // defaultSize).
                                                                                            return CreateAPIConverterInvocation("GetFontSize")
                                                                                                    .WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontSize));
                                                                                        },
                                                                                        (o, p, s, e) =>
                                                                                        {
                                                                                            // SetFontSize passes the default family and style
                                                                                            // after p and e. Every Set call uses the same
                                                                                            // argument order: current value, new part, then the
                                                                                            // two remaining defaults in family, size, style
                                                                                            // order.
                                                                                            return GeneratorUtilities.AssignTo(
                                                                                                CreateAPIConverterInvocation("SetFontSize")
                                                                                                    .WithArgumentList(GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontStyle)), p);

                                                                                        }, hostProperty:
                                                                                               new XamarinFormSplitPropertyItemInfo(FontSizeSuffix, (t, p) =>
                                                                                               {
                                                                                                   // The host FontSize property converts through
                                                                                                   // PlatformAPIConverter.ToFontSize in both
                                                                                                   // directions, so each lambda emits ToFontSize(p).
                                                                                                   return CreatePlatformAPIConverterInvocation("ToFontSize").WithArgumentList(GeneratorUtilities.ToArgumentList(p));
                                                                                               }, (t, p) =>
                                                                                               {
                                                                                                   return CreatePlatformAPIConverterInvocation("ToFontSize").WithArgumentList(GeneratorUtilities.ToArgumentList(p));
                                                                                               })),
                                                        new SplitPropertyItemDefinition(FontStyleSuffix, "Returns or sets the font style for the {0}.",
                                                                                         IGTypeSymbol.FromType(SyntaxFactory.ParseTypeName("Infragistics.Controls.TypefaceStyle", 0, true), TypeKind.Enum), 
                                                                                         (o, p, s) =>
                                                                                         {
                                                                                             // The style getter falls back to the widget's default
                                                                                             // style, like the family and size getters.
                                                                                             return CreateAPIConverterInvocation("GetFontStyle")
                                                                                                     .WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontStyle));
                                                                                         },
                                                                                         (o, p, s, e) =>
                                                                                         {
                                                                                             // The style item is typed as the TypefaceStyle enum,
                                                                                             // parsed with offset 0 and consumeFullText true. Its
                                                                                             // setter emits SetFontStyle(p, e, defaultFamily,
                                                                                             // defaultSize).
                                                                                             return GeneratorUtilities.AssignTo(
                                                                                                 CreateAPIConverterInvocation("SetFontStyle")
                                                                                                     .WithArgumentList(GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontSize)), p);

                                                                                         },
                    hostProperty: new XamarinFormSplitPropertyItemInfo("FontAttributes", (t, p) =>
                                                                        {
                                                                            // The style maps to the host property FontAttributes
                                                                            // rather than to a property with the FontStyle
                                                                            // suffix. This first lambda emits
                                                                            // ToTypefaceStyle(p).
                                                                            return CreatePlatformAPIConverterInvocation("ToTypefaceStyle").WithArgumentList(GeneratorUtilities.ToArgumentList(p));
                                                                        },
                                                                        (t, p) =>
                                                                        {
                                                                            // The second lambda emits ToFontAttributes(p), so
                                                                            // the two directions use different converter
                                                                            // methods, unlike the size mapping.
                                                                            return CreatePlatformAPIConverterInvocation("ToFontAttributes").WithArgumentList(GeneratorUtilities.ToArgumentList(p));
                                                                        }))});
            // The base keeps this array in _fontPropertyItems and reuses it for every split font
            // property of this generator.
            return fontPropertyItems;
        }

        protected override string PlatformName
        {
            get { return "Xamarin iOS"; }
        }

        /// <summary>
        /// The base passes these suffixes, together with the items above, to
        /// SplitPropertyUtilities.WithDefaultValues when it attaches the family, size and style
        /// defaults.
        /// </summary>
        protected override string SplitFontFamilyPropertySuffix
        {
            get { return FontFamilySuffix; }
        }

        protected override string SplitFontSizePropertySuffix
        {
            get { return FontSizeSuffix; }
        }

        protected override string SplitFontStylePropertySuffix
        {
            get { return FontStyleSuffix; }
        }

        /// <summary>
        /// These four expressions feed GeneratorUtilities.GetDefaultStyle in the base, which builds
        /// the default style expression passed on to the style items.
        /// </summary>
        protected override ExpressionSyntax SplitFontStyleNone
        {
            get { return FontStyleNone; }
        }

        protected override ExpressionSyntax SplitFontStyleBold
        {
            get { return FontStyleBold; }
        }

        protected override ExpressionSyntax SplitFontStyleItalic
        {
            get { return FontStyleItalic; }
        }

        protected override ExpressionSyntax SplitFontStyleBoldItalic
        {
            get { return FontStyleBoldItalic; }
        }
    }
}
