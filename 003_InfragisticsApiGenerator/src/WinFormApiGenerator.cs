/*
 * Supplies the Windows Forms flavour of the API generator by overriding hooks of the shared
 * ApiGenerator base. The constructor decides whether licensing and conversions target
 * Infragistics.Win.DataVisualization or fall back to Infragistics.Shared and System.Drawing,
 * depending on which types the compilation can see. It then registers conversions between portable
 * types and their WinForms or DataVisualization counterparts, and builds two templates that split
 * a font property into family, size and style properties. Each conversion and split item emits
 * calls to static helpers on APIConverters, DVAPIConverters, or the DataVisualization Brush and
 * Style classes. CreateSplitPropertyInfo picks one of the two templates by the property's type.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.Immutable;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Infragistics.ApiGenerator;

namespace Infragistics.ApiGenerator
{
    class WinFormApiGenerator : ApiGenerator
    {
        /// <summary>
        /// Parsed once and reused as the left side of the member accesses below, so each one is
        /// emitted as fully qualified code.
        /// </summary>
        internal static readonly NameSyntax FontStyleType = SyntaxFactory.ParseName("System.Drawing.FontStyle");
        internal static readonly ExpressionSyntax FontStyleNone = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Regular");
        internal static readonly ExpressionSyntax FontStyleBold = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Bold");
        internal static readonly ExpressionSyntax FontStyleItalic = GeneratorUtilities.CreateSimpleMemberAccess(FontStyleType, "Italic");
        /// <summary>
        /// Wrapped in parentheses so that "(Bold | Italic)" stays one operand wherever it is
        /// placed, for example as an argument or inside a larger expression. It is one of the four
        /// candidates handed to GetDefaultStyle in CreateSplitPropertyInfo.
        /// </summary>
        internal static readonly ExpressionSyntax FontStyleBoldItalic = SyntaxFactory.ParenthesizedExpression(
            SyntaxFactory.BinaryExpression(SyntaxKind.BitwiseOrExpression,
                FontStyleBold,
                FontStyleItalic));

        /// <summary>
        /// Used only for the FontNameConverter attribute that the constructor attaches to the
        /// generated font family properties.
        /// </summary>
        internal static readonly NameSyntax TypeConverterAttributeType = SyntaxFactory.ParseName("System.ComponentModel.TypeConverterAttribute");

        /// <summary>
        /// Split template for portable FontInfo properties; its getters and setters call
        /// Infragistics.Win.DataVisualization.DVAPIConverters.
        /// </summary>
        private readonly ImmutableArray<SplitPropertyItemDefinition> _fontInfoPropertyItems;
        /// <summary>
        /// Split template for string properties that carry widget font info; its getters and
        /// setters call Infragistics.APIConverters.
        /// </summary>
        private readonly ImmutableArray<SplitPropertyItemDefinition> _textStylePropertyItems;

        /// <summary>
        /// These suffixes name the split items and act as the keys
        /// SplitPropertyUtilities.WithDefaultValues uses to find each item when defaults are
        /// attached.
        /// </summary>
        private const string FontFamilySuffix = "FontFamily";
        private const string FontSizeSuffix = "FontSize";
        private const string FontTextStyleSuffix = "TextStyle";
        private const string FontStyleName = "FontStyle";

        /// <summary>
        /// Each of these symbols is null when the compilation has no type by that metadata name, so
        /// readers must check before use, as CreateSplitPropertyInfo does for
        /// PortableFontInfoSymbol.
        /// </summary>
        internal readonly INamedTypeSymbol DataVisualizationBrushSymbol;
        internal readonly INamedTypeSymbol PortableBrushSymbol;
        internal readonly INamedTypeSymbol PortableFontInfoSymbol;
        internal readonly INamedTypeSymbol DataVisualizationStyleSymbol;
        internal readonly INamedTypeSymbol PortableStyleSymbol;
        /// <summary>
        /// Set once in the constructor from the chosen license namespace, so every license
        /// reference emitted by this generator uses the same namespace.
        /// </summary>
        internal readonly TypeSyntax UltraLicenseType;
        internal readonly TypeSyntax UltraLicenseProviderType;
        internal readonly NameSyntax UltraLicenseAttributeType;
        internal readonly NameSyntax IUltraLicensedComponentType;
        internal readonly TypeSyntax AboutDialogEditorType;
        /// <summary>
        /// Defaults to Infragistics.Shared.LocalizedDescription and is replaced only when the
        /// generator info names its own localized-attribute namespace.
        /// </summary>
        internal NameSyntax LocalizedDescriptionAttributeType = SyntaxFactory.QualifiedName(
            SyntaxFactory.QualifiedName(
                SyntaxFactory.IdentifierName("Infragistics"),
                SyntaxFactory.IdentifierName("Shared")),
            SyntaxFactory.IdentifierName("LocalizedDescription"));
        internal NameSyntax LocalizedCategoryAttributeType = SyntaxFactory.QualifiedName(
            SyntaxFactory.QualifiedName(
                SyntaxFactory.IdentifierName("Infragistics"),
                SyntaxFactory.IdentifierName("Shared")),
            SyntaxFactory.IdentifierName("LocalizedCategory"));

        internal WinFormApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
            // The presence of the DataVisualization Rectangle type is the test for whether that
            // assembly is referenced at all.
            bool hasDataVisualization = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Rectangle") != null;
            if (hasDataVisualization)
            {
                var dvLicenseAttribute = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.UltraLicenseAttribute");
                // A DataVisualization license attribute that is not public, and whose assembly
                // does not grant this compilation internal access, cannot be referenced from
                // generated code, so licensing falls back to Infragistics.Shared. If the attribute
                // type is absent, DataVisualization stays selected.
                if (dvLicenseAttribute != null && dvLicenseAttribute.DeclaredAccessibility != Accessibility.Public && !dvLicenseAttribute.ContainingAssembly.GivesAccessTo(generatorInfo.Compilation.Assembly))
                {
                    hasDataVisualization = false;
                }
            }
            // For example, an accessible DataVisualization assembly gives
            // "Infragistics.Win.DataVisualization.UltraLicense" below, and otherwise
            // "Infragistics.Shared.UltraLicense".
            var licenseNamespace = hasDataVisualization ? "Infragistics.Win.DataVisualization" : "Infragistics.Shared";
            this.UltraLicenseType = SyntaxFactory.ParseTypeName(licenseNamespace + ".UltraLicense");
            this.UltraLicenseProviderType = SyntaxFactory.ParseTypeName(licenseNamespace + ".UltraLicenseProvider");
            this.UltraLicenseAttributeType = SyntaxFactory.ParseName(licenseNamespace + ".UltraLicenseAttribute");
            this.IUltraLicensedComponentType = SyntaxFactory.ParseName(licenseNamespace + ".IUltraLicensedComponent");
            this.AboutDialogEditorType = SyntaxFactory.ParseTypeName(licenseNamespace + ".AboutDialogEditor");

            this.DataVisualizationBrushSymbol = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Brush");
            this.DataVisualizationStyleSymbol = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Style");
            this.PortableBrushSymbol = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Portable.Graphics.Media.Brush");
            this.PortableStyleSymbol = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Portable.Components.UI.Style");
            this.PortableFontInfoSymbol = generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Portable.FontInfo");

            // This repeats the Rectangle lookup instead of reading hasDataVisualization. A
            // DataVisualization assembly whose license attribute is inaccessible therefore still
            // gets the DataVisualization Rectangle conversion, while its licensing uses
            // Infragistics.Shared.
            if (generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Rectangle") != null)
            {
                // Arguments are the portable type's metadata name, the target's simple name and
                // namespace, then the from and to expression builders; each lambda ignores its
                // third parameter.
                AddConversion("Infragistics.Portable.Rect", "Rectangle", "Infragistics.Win.DataVisualization",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromDVPortable(s, e, "ConvertRect"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToDVPortable(s, e, "ConvertRect"),
                    exact: false);
            }
            else
            {
                AddConversion("Infragistics.Portable.Rect", "RectangleF", "System.Drawing",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromPortable(s, e, "ConvertRect"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToPortable(s, e, "ConvertRect"),
                    exact: false);
            }
            // Same choice as for Rect, with the selected target logged, so either a
            // DataVisualization Point or a System.Drawing PointF is used, never both.
            if (generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Point") != null)
            {
                generatorInfo.Logger.LogMessage("Using conversion from '{0}' to '{1}'", "Infragistics.Portable.Point", "Infragistics.Win.DataVisualization.Point");
                AddConversion("Infragistics.Portable.Point", "Point", "Infragistics.Win.DataVisualization",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromDVPortable(s, e, "ConvertPoint"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToDVPortable(s, e, "ConvertPoint"),
                    exact: false);
            }
            else
            {
                generatorInfo.Logger.LogMessage("Using conversion from '{0}' to '{1}'", "Infragistics.Portable.Point", "System.Drawing.PointF");
                AddConversion("Infragistics.Portable.Point", "PointF", "System.Drawing",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromPortable(s, e, "ConvertPoint"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToPortable(s, e, "ConvertPoint"),
                    exact: false);
            }
            // Color and Size conversions are always registered and always go through
            // Infragistics.APIConverters.
            AddConversion("Infragistics.Portable.Graphics.Media.Color", "Color", "System.Drawing",
                (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromPortable(s, e, "ConvertColor"),
                (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToPortable(s, e, "ConvertColor"),
                exact: false);
            AddConversion("Infragistics.Portable.Size", "SizeF", "System.Drawing",
                (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromPortable(s, e, "ConvertSize"),
                (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToPortable(s, e, "ConvertSize"),
                exact: false);
            if (generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Brush") != null)
            {
                // Passing "Brush" as the class name makes the emitted call
                // Infragistics.Win.DataVisualization.Brush.FromBrush(x) or ToBrush(x) rather than
                // a DVAPIConverters method.
                AddConversion("Infragistics.Portable.Graphics.Media.Brush", "Brush", "Infragistics.Win.DataVisualization",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromDVPortable(s, e, "FromBrush", "Brush"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToDVPortable(s, e, "ToBrush", "Brush"),
                    exact: false);
            }
            if (generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Win.DataVisualization.Style") != null)
            {
                // Likewise emits Infragistics.Win.DataVisualization.Style.FromStyle(x) or
                // ToStyle(x).
                AddConversion("Infragistics.Portable.Components.UI.Style", "Style", "Infragistics.Win.DataVisualization",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromDVPortable(s, e, "FromStyle", "Style"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToDVPortable(s, e, "ToStyle", "Style"),
                    exact: false);
            }
            // The DataTemplate conversion exists only when the compilation contains
            // CustomRenderTemplate, and it uses APIConverters.ConvertDataTemplate in both
            // directions.
            if (generatorInfo.Compilation.GetTypeByMetadataName("Infragistics.Graphics.CustomRenderTemplate") != null)
            {
                AddConversion("Infragistics.Portable.Components.Data.DataTemplate", "CustomRenderTemplate", "Infragistics.Graphics",
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertFromPortable(s, e, "ConvertDataTemplate"),
                    (ITypeSymbol s, ExpressionSyntax e, INamedTypeSymbol i) => ConvertToPortable(s, e, "ConvertDataTemplate"),
                    exact: false);
            }

            // One attribute list shared by the family item of both templates: an EditorAttribute
            // naming System.Drawing.Design.FontNameEditor against UITypeEditor, and a
            // TypeConverterAttribute naming FontConverter.FontNameConverter.
            AttributeListSyntax fontNameAttribute = SyntaxFactory.AttributeList(SyntaxFactory.SeparatedList(new[]
            {
                GeneratorUtilities.ToAttribute(WinFormTypeBuilder.EditorAttributeType,
                    GeneratorUtilities.CreateLiteralExpression("System.Drawing.Design.FontNameEditor, System.Drawing.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),
                    SyntaxFactory.TypeOfExpression(WinFormTypeBuilder.UITypeEditorType)),
                GeneratorUtilities.ToAttribute(TypeConverterAttributeType,
                    SyntaxFactory.TypeOfExpression(SyntaxFactory.ParseTypeName("System.Drawing.FontConverter.FontNameConverter")))
            }));

            // Every getter calls APIConverters.GetX(p, default) with that item's own default.
            // Every setter calls SetX(p, value, the other two defaults) and assigns the result
            // back to p, so one font value is rebuilt on each set. For example, setting size emits
            // p = Infragistics.APIConverters.SetFontSize(p, e, defaultFamily, defaultStyle). The
            // lambdas cast s to FontSplitPropertyItem, so they work only with items of that type.
            _textStylePropertyItems = ImmutableArray<SplitPropertyItemDefinition>.Empty.AddRange(new[]
            {
                new SplitPropertyItemDefinition(FontFamilySuffix, "Returns or sets the font family for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.String"), this),
                    (o, p, s) => CreateAPIConverterInvocation("GetFontFamily").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontFamily)),
                    (o, p, s, e) => GeneratorUtilities.AssignTo(CreateAPIConverterInvocation("SetFontFamily").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontSize, ((FontSplitPropertyItem)s).DefaultFontStyle)), p),
                    attributes: fontNameAttribute),
                new SplitPropertyItemDefinition(FontSizeSuffix, "Returns or sets the font size for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.Double"), this),
                     (o, p, s) => CreateAPIConverterInvocation("GetFontSize").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontSize)),
                     (o, p, s, e) => GeneratorUtilities.AssignTo(CreateAPIConverterInvocation("SetFontSize").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontStyle)), p)),
                new SplitPropertyItemDefinition(FontTextStyleSuffix, "Returns or sets the font style for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.Drawing.FontStyle"), this),
                     (o, p, s) => CreateAPIConverterInvocation("GetFontStyle").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontStyle)),
                     (o, p, s, e) => GeneratorUtilities.AssignTo(CreateAPIConverterInvocation("SetFontStyle").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontSize)), p),
                    value: FontStyleName)
            });

            // Mirrors the text-style template item for item, but emits calls to
            // Infragistics.Win.DataVisualization.DVAPIConverters for properties typed as portable
            // FontInfo.
            _fontInfoPropertyItems = ImmutableArray<SplitPropertyItemDefinition>.Empty.AddRange(new[]
            {
                new SplitPropertyItemDefinition(FontFamilySuffix, "Returns or sets the font family for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.String"), this),
                    (o, p, s) => CreateDVAPIConverterInvocation("GetFontFamily", "DVAPIConverters").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontFamily)),
                    (o, p, s, e) => GeneratorUtilities.AssignTo(CreateDVAPIConverterInvocation("SetFontFamily", "DVAPIConverters").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontSize, ((FontSplitPropertyItem)s).DefaultFontStyle)), p),
                    attributes: fontNameAttribute),
                new SplitPropertyItemDefinition(FontSizeSuffix, "Returns or sets the font size for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.Double"), this),
                     (o, p, s) => CreateDVAPIConverterInvocation("GetFontSize", "DVAPIConverters").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontSize)),
                     (o, p, s, e) => GeneratorUtilities.AssignTo(CreateDVAPIConverterInvocation("SetFontSize", "DVAPIConverters").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontStyle)), p)),
                new SplitPropertyItemDefinition(FontTextStyleSuffix, "Returns or sets the font style for the {0}.",
                     IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.Drawing.FontStyle"), this),
                    (o, p, s) => CreateDVAPIConverterInvocation("GetFontStyle", "DVAPIConverters").WithArgumentList(GeneratorUtilities.ToArgumentList(p, ((FontSplitPropertyItem)s).DefaultFontStyle)),
                     (o, p, s, e) => GeneratorUtilities.AssignTo(CreateDVAPIConverterInvocation("SetFontStyle", "DVAPIConverters").WithArgumentList(
                        GeneratorUtilities.ToArgumentList(p, e, ((FontSplitPropertyItem)s).DefaultFontFamily, ((FontSplitPropertyItem)s).DefaultFontSize)), p),
                    value: FontStyleName)
            });

            // The fallback to licenseNamespace is computed, but the fields are reassigned only
            // when a namespace was given. Without one, they keep their Infragistics.Shared
            // initializers even when licensing uses DataVisualization.
            var localizedAttributeNamespace = !String.IsNullOrEmpty(generatorInfo.LocalizedAttributeNamespace)
                ? generatorInfo.LocalizedAttributeNamespace
                : licenseNamespace;
            if (!String.IsNullOrEmpty(generatorInfo.LocalizedAttributeNamespace))
            {
                // ParseTypeName on a dotted name yields a qualified name, which is why the cast to
                // NameSyntax holds here.
                this.LocalizedDescriptionAttributeType = (NameSyntax)SyntaxFactory.ParseTypeName(localizedAttributeNamespace + ".LocalizedDescription");
                this.LocalizedCategoryAttributeType = (NameSyntax)SyntaxFactory.ParseTypeName(localizedAttributeNamespace + ".LocalizedCategory");
            }
        }

        /// <summary>
        /// Runs the base initialization first, then reads the widget attribute's IsLicensed named
        /// argument.
        /// </summary>
        internal override void InitializeTypeInfo(GeneratorTypeInfo typeInfo, AttributeData widgetAttribute)
        {
            base.InitializeTypeInfo(typeInfo, widgetAttribute);
            if (widgetAttribute != null)
            {
                // check for IsLicensed argument
                if (widgetAttribute.NamedArguments.Length > 0)
                {
                    // When IsLicensed is absent, FirstOrDefault returns a default pair. Only a
                    // GetBool result equal to true sets IsLicensed, and this code never sets it to
                    // false.
                    var isLicensedArgument = widgetAttribute.NamedArguments
                        .Where(p => p.Key == "IsLicensed")
                        .FirstOrDefault();
                    if (GeneratorUtilities.GetBool(isLicensedArgument.Value) == true)
                    {
                        typeInfo.IsLicensed = true;
                    }
                }
            }
        }

        protected override string PlatformName
        {
            get { return "Windows Forms"; }
        }

        /// <summary>
        /// Drops the INotifyPropertyChanged interface itself and any INPC event that explicitly
        /// implements that interface. Every other symbol, including null, is decided by the base
        /// class.
        /// </summary>
        protected internal override bool ShouldIncludeMember(ISymbol symbol)
        {
            if (symbol != null)
            {
                if (symbol.Equals(INotifyPropertyChangedSymbol))
                {
                    return false;
                }
                if (symbol.Kind == SymbolKind.Event &&
                    IsINPCEvent((IEventSymbol)symbol) &&
                    ((IEventSymbol)symbol).ExplicitInterfaceImplementations.Any(n => n.ContainingType.Equals(INotifyPropertyChangedSymbol)))
                {
                    return false;
                }
            }
            return base.ShouldIncludeMember(symbol);
        }

#pragma warning disable 612
        /// <summary>
        /// Warning 612 (use of an obsolete member) is silenced for these helpers. Each From/To pair
        /// emits the same call, and the same method name is used for both directions. The
        /// argument's type in the generated code therefore decides which overload runs. The
        /// internalType parameter is not used.
        /// </summary>
        private static ExpressionSyntax ConvertFromPortable(ITypeSymbol internalType, ExpressionSyntax expression, string apiConverterMethodName)
        {
            return CreateAPIConverterInvocation(apiConverterMethodName).WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }

        /// <summary>
        /// When no class name is given, the call targets DVAPIConverters; Brush and Style pass
        /// their own class names instead.
        /// </summary>
        private static ExpressionSyntax ConvertFromDVPortable(ITypeSymbol internalType, ExpressionSyntax expression, string apiConverterMethodName, string dvClassName = "DVAPIConverters")
        {
            return CreateDVAPIConverterInvocation(apiConverterMethodName, dvClassName).WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }

        private static ExpressionSyntax ConvertToPortable(ITypeSymbol internalType, ExpressionSyntax expression, string apiConverterMethodName)
        {
            return CreateAPIConverterInvocation(apiConverterMethodName).WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }

        private static ExpressionSyntax ConvertToDVPortable(ITypeSymbol internalType, ExpressionSyntax expression, string apiConverterMethodName, string dvClassName = "DVAPIConverters")
        {
            return CreateDVAPIConverterInvocation(apiConverterMethodName, dvClassName).WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }
#pragma warning restore 612

        /// <summary>
        /// Maps each generator attribute role to its WinForms-specific attribute type, so the base
        /// reads WFWidget, WFWidgetNamespace, WFWidgetMemberName and WFSuppressWidgetMember. The
        /// second argument is null.
        /// </summary>
        internal override GeneratorAttributeInfo CreateAttributeInfo()
        {
            return new GeneratorAttributeInfo(new[]
            {
                Tuple.Create(GeneratorAttribute.Widget, typeof(WFWidgetAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(WFWidgetNamespaceAttribute)),
                Tuple.Create(GeneratorAttribute.WidgetMemberName, typeof(WFWidgetMemberNameAttribute)),
                Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(WFSuppressWidgetMemberAttribute))
            }, null);
        }

        /// <summary>
        /// Returns Infragistics.APIConverters.&lt;name&gt;() with an empty argument list; callers
        /// supply the arguments through WithArgumentList.
        /// </summary>
        private static InvocationExpressionSyntax CreateAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(
                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                    SyntaxFactory.QualifiedName(
                        SyntaxFactory.IdentifierName("Infragistics"),
                        SyntaxFactory.IdentifierName("APIConverters")),
                    SyntaxFactory.IdentifierName(apiConverterMethodName)));
        }

        /// <summary>
        /// Returns Infragistics.Win.DataVisualization.&lt;dvClassName&gt;.&lt;name&gt;() with an
        /// empty argument list, to be filled by the caller.
        /// </summary>
        private static InvocationExpressionSyntax CreateDVAPIConverterInvocation(string apiConverterMethodName, string dvClassName)
        {
            return SyntaxFactory.InvocationExpression(
                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.QualifiedName(
                        SyntaxFactory.QualifiedName(
                            SyntaxFactory.IdentifierName("Infragistics"),
                            SyntaxFactory.IdentifierName("Win")),
                    SyntaxFactory.IdentifierName("DataVisualization")),
                SyntaxFactory.IdentifierName(dvClassName)),
            SyntaxFactory.IdentifierName(apiConverterMethodName)));
        }

        /// <summary>
        /// Passes this generator to the builder so it can use the license, attribute and symbol
        /// fields set up in the constructor.
        /// </summary>
        internal override TypeBuilderBase CreateTypeBuilder()
        {
            return new WinFormTypeBuilder(this);
        }

        internal override ImmutableArray<SplitPropertyItem> CreateSplitPropertyInfo(IPropertySymbol symbol, string[] substitutions)
        {
            // The font-info tuple supplies a name (Item1), a description format (Item2), a default
            // family (Item3), a nullable default size (Item4) and two values from which
            // GetDefaultStyle picks a default style expression (Item5, Item6).
            var fontInfo = AttributeInfo.GetWidgetFontInfo(symbol);
            // String properties with font info are checked first and use the APIConverters
            // template; the FontInfo branch below never sees them.
            if (fontInfo != null && symbol.Type.SpecialType == SpecialType.System_String)
            {
                ExpressionSyntax exp1 = CreateLiteral(fontInfo.Item3);
                ExpressionSyntax exp2 = CreateLiteral(fontInfo.Item4);
                ExpressionSyntax exp3 = GeneratorUtilities.GetDefaultStyle(fontInfo.Item5, fontInfo.Item6,
                    FontStyleNone, FontStyleBold, FontStyleItalic, FontStyleBoldItalic);
                // For example, a format "Font of the {0}" with substitutions {"Axis"} gives "Font
                // of the Axis". A format with more placeholders than substitutions makes
                // string.Format throw.
                var description = substitutions != null ? string.Format(fontInfo.Item2, substitutions) : fontInfo.Item2;
                // Defaults are attached one suffix at a time. The size item gets a null default
                // when Item4 has no value, although exp2 is still passed as the split's size
                // expression.
                return CreateSplitItemsFromWidgetFont(symbol, fontInfo.Item1, description, exp1, exp2, exp3,
                    SplitPropertyUtilities.WithDefaultValues(
                        SplitPropertyUtilities.WithDefaultValues(
                            SplitPropertyUtilities.WithDefaultValues(_textStylePropertyItems, FontFamilySuffix, exp1),
                            FontSizeSuffix, !fontInfo.Item4.HasValue ? null : exp2),
                        FontTextStyleSuffix, exp3));
            }
            // Portable FontInfo properties take the DataVisualization template, but only when that
            // symbol was found in the compilation.
            if (PortableFontInfoSymbol != null && fontInfo != null && symbol.Type.Equals(PortableFontInfoSymbol))
            {
                ExpressionSyntax exp1 = CreateLiteral(fontInfo.Item3);
                ExpressionSyntax exp2 = CreateLiteral(fontInfo.Item4);
                ExpressionSyntax exp3 = GeneratorUtilities.GetDefaultStyle(fontInfo.Item5, fontInfo.Item6,
                    FontStyleNone, FontStyleBold, FontStyleItalic, FontStyleBoldItalic);
                var description = substitutions != null ? string.Format(fontInfo.Item2, substitutions) : fontInfo.Item2;
                return CreateSplitItemsFromWidgetFont(symbol, fontInfo.Item1, description, exp1, exp2, exp3,
                    SplitPropertyUtilities.WithDefaultValues(
                        SplitPropertyUtilities.WithDefaultValues(
                            SplitPropertyUtilities.WithDefaultValues(_fontInfoPropertyItems, FontFamilySuffix, exp1),
                            FontSizeSuffix, !fontInfo.Item4.HasValue ? null : exp2),
                        FontTextStyleSuffix, exp3));
            }
            // Properties without font info, or of any other type, fall back to the base class's
            // splitting.
            return base.CreateSplitPropertyInfo(symbol, substitutions);
        }
    }
}
