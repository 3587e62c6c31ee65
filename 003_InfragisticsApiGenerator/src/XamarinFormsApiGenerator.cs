/*
 * Configures the Roslyn-based API generator for Xamarin Forms. The constructor looks up the core
 * geometry and font-info types in the compilation. It registers conversions that send each
 * internal graphics type through a static method on XFAPIConverter. It also builds three
 * split-property definitions that expose one font-info property as separate family, size and
 * attributes properties. CreateSplitPropertyInfo uses those definitions only for font-info
 * properties that carry widget font info. ShouldIncludeMember then drops certain members of
 * wrapper types, using the per-symbol cache kept by IsXamarinFormsWrapperType.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    internal class XamarinFormsApiGenerator : ApiGenerator
    {
        /// <summary>
        /// Built once in the constructor and shared by every font-info property;
        /// CreateSplitPropertyInfo layers each property's own defaults on top through
        /// WithDefaultValues rather than rebuilding the definitions.
        /// </summary>
        private ImmutableArray<SplitPropertyItemDefinition> _fontPropertyItems;
        /// <summary>
        /// Caches both true and false answers, so a type that is not a wrapper also skips the
        /// inherited-attribute search on later calls.
        /// </summary>
        private Dictionary<INamedTypeSymbol, bool> _isXamarinFormsWrapper = new Dictionary<INamedTypeSymbol, bool>();

        internal XamarinFormsApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
            // GetTypeByMetadataName yields null when the type is absent from the compilation;
            // symbol.Type.Equals(null) is then false, and font splitting is never applied.
            this.FontInfoType = this.Compilation.GetTypeByMetadataName("Infragistics.Portable.FontInfo");

            // These three symbols are read only by IsValidPixelBasedPropertyType.
            this.CoreThicknessType = this.Compilation.GetTypeByMetadataName("Infragistics.Core.Graphics.Thickness");
            this.CoreRectType = this.Compilation.GetTypeByMetadataName("Infragistics.Core.Rect");
            this.CorePointType = this.Compilation.GetTypeByMetadataName("Infragistics.Core.Point");

            ////rect
            base.AddConversion("Infragistics.Core.Rect", "Rect", "Infragistics.XamarinForms", (s, e, i) => ConvertDVXFType(s, e), (s, e, i) => ConvertDVXFType(s, e));
            // Arguments are the source metadata name, the target type name and namespace, and one
            // lambda per direction. Both directions emit the same XFAPIConverter.Convert(expr)
            // call, so the generated code relies on overload resolution on the argument's type.
            // Rect and Brush target Infragistics.XamarinForms, while Point, Color and Thickness
            // target Xamarin.Forms.
            base.AddConversion("Infragistics.Core.Point", "Point", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e), (s, e, i) => ConvertDVXFType(s, e));

            ////brush
            base.AddConversion("Infragistics.Core.Graphics.Brush", "Brush", "Infragistics.XamarinForms", (s, e, i) => ConvertDVXFType(s, e), (s, e, i) => ConvertDVXFType(s, e));
            base.AddConversion("Infragistics.Core.Graphics.Color", "Color", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e), (s, e, i) => ConvertDVXFType(s, e));
            base.AddConversion("Infragistics.Core.Graphics.Thickness", "Thickness", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e), (s, e, i) => ConvertDVXFType(s, e));

            // The Portable types map to the same target names as the Core types, but they call
            // ConvertInternal, so the two families stay apart by method name. The trailing true is
            // passed for Rect, Point and Thickness but not for Brush or Color.
            base.AddConversion("Infragistics.Portable.Rect", "Rect", "Infragistics.XamarinForms", (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), true);
            base.AddConversion("Infragistics.Portable.Point", "Point", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), true);
            base.AddConversion("Infragistics.Portable.Graphics.Media.Brush", "Brush", "Infragistics.XamarinForms", (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"));
            base.AddConversion("Infragistics.Portable.Graphics.Media.Color", "Color", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"));
            base.AddConversion("Infragistics.Portable.Graphics.Media.Thickness", "Thickness", "Xamarin.Forms", (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), (s, e, i) => ConvertDVXFType(s, e, "ConvertInternal"), true);

            // There are three definitions, in the order family, size, attributes. Each takes a
            // suffix, a description format whose {0} receives the property description, and the
            // part's type. It also takes a getter builder (o, p, s) and a setter builder (o, p, s,
            // e). Every builder casts s to FontSplitPropertyItem to read the defaults, so any
            // other item type throws InvalidCastException.
            var items = ImmutableArray<SplitPropertyItemDefinition>.Empty;
            _fontPropertyItems = items.AddRange(new SplitPropertyItemDefinition[]
            {
                new SplitPropertyItemDefinition(
                    FontFamilyPropertySuffix,
                    "Returns or sets the font family for the {0}.",
                    IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.String"), this),
                    (o, p, s) => 
                        {
                            // Emits XFAPIConverter.GetFontFamily(p, defaultFamily). For example,
                            // with p being this.TitleFont and a default of "Arial", the output is
                            // GetFontFamily(this.TitleFont, "Arial").
                            return
                                CreateAPIConverterInvocation("GetFontFamily").WithArgumentList(
                                    GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] 
                                    {
                                        p,
                                        ((FontSplitPropertyItem)s).DefaultFontFamily
                                    })
                                );
                        },
                    (o, p, s, e) => 
                        {
                            // Emits p = XFAPIConverter.SetFontFamily(p, e, defaultSize,
                            // defaultStyle). The defaults passed are those of the other two parts,
                            // and the call's result replaces the whole font value on each set.
                            return
                                GeneratorUtilities.AssignTo(
                                        CreateAPIConverterInvocation("SetFontFamily").WithArgumentList(
                                                        GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] 
                                                        {
                                                            p,
                                                            e,
                                                            ((FontSplitPropertyItem)s).DefaultFontSize,
                                                            ((FontSplitPropertyItem)s).DefaultFontStyle
                                                        })
                                        ),
                                        p
                                );
                        }),

                new SplitPropertyItemDefinition(
                    FontSizePropertySuffix,
                    "Returns or sets the font size for the {0}.",
                    IGTypeSymbol.FromType(this.Compilation.GetTypeByMetadataName("System.Double"), this),
                    (o, p, s) => 
                        {
                            // Same pattern as the family getter, with the size default as the
                            // fallback.
                            return
                                CreateAPIConverterInvocation("GetFontSize").WithArgumentList(
                                    GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] 
                                                {
                                                    p,
                                                    ((FontSplitPropertyItem)s).DefaultFontSize
                                                })
                                );
                        },
                    (o, p, s, e) => 
                        {
                            // The setter passes the family and style defaults. Only this
                            // definition adds a further null argument and a TypeConverter
                            // attribute naming Xamarin.Forms.FontSizeConverter, so the generated
                            // double property is set from strings through that converter.
                            return 
                                GeneratorUtilities.AssignTo(
                                        CreateAPIConverterInvocation("SetFontSize").WithArgumentList(
                                                        GeneratorUtilities.ToArgumentList(new ExpressionSyntax[]
                                                            {
                                                                p,
                                                                e,
                                                                ((FontSplitPropertyItem)s).DefaultFontFamily,
                                                                ((FontSplitPropertyItem)s).DefaultFontStyle
                                                            })
                                                        ),
                                        p
                                );
                        },
                    null,
                    GeneratorUtilities.ToAttributeList(
                        TypeConverterType,
                        SyntaxFactory.TypeOfExpression(SyntaxFactory.ParseTypeName("Xamarin.Forms.FontSizeConverter"))
                    )
                ),
                
                new SplitPropertyItemDefinition(
                    FontAttributesPropertySuffix,
                    "Returns or sets the font style for the {0}.",
                    IGTypeSymbol.FromType(SyntaxFactory.ParseTypeName("Xamarin.Forms.FontAttributes"), TypeKind.Enum),
                    (o, p, s) => 
                        {
                            // The type of this part comes from a parsed type name marked as an
                            // enum rather than from a compilation symbol, so no Xamarin.Forms
                            // reference is needed in the compilation.
                            return
                                CreateAPIConverterInvocation("GetFontAttributes").WithArgumentList(
                                    GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] 
                                    {
                                        p,
                                        ((FontSplitPropertyItem)s).DefaultFontStyle
                                    })
                                );
                        },
                    (o, p, s, e) =>
                        {
                            // Emits p = XFAPIConverter.SetFontAttributes(p, e, defaultFamily,
                            // defaultSize), keeping the other two parts' defaults like the sibling
                            // setters.
                            return 
                                GeneratorUtilities.AssignTo(
                                    CreateAPIConverterInvocation("SetFontAttributes").WithArgumentList(
                                        GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] 
                                            {
                                                p,
                                                e,
                                                ((FontSplitPropertyItem)s).DefaultFontFamily,
                                                ((FontSplitPropertyItem)s).DefaultFontSize
                                            })
                                    ),
                                    p
                                );
                        })
            });
        }

        /// <summary>
        /// Builds the fully qualified call
        /// Infragistics.XamarinForms.Controls.XFAPIConverter.&lt;name&gt;(expression), so the
        /// generated file needs no using directive. For example, ConvertDVXFType(t, x,
        /// "ConvertInternal") yields ...XFAPIConverter.ConvertInternal(x).
        /// </summary>
        private static ExpressionSyntax ConvertDVXFType(ITypeSymbol internalType, ExpressionSyntax expression, string apiConverterMethodName = "Convert")
        {
            return SyntaxFactory.InvocationExpression(
                    SyntaxFactory.MemberAccessExpression(
                        SyntaxKind.SimpleMemberAccessExpression,
                        SyntaxFactory.QualifiedName(
                            SyntaxFactory.QualifiedName(
                                SyntaxFactory.QualifiedName(
                                    SyntaxFactory.IdentifierName("Infragistics"),
                                    SyntaxFactory.IdentifierName("XamarinForms")),
                                SyntaxFactory.IdentifierName("Controls")),
                            SyntaxFactory.IdentifierName("XFAPIConverter")),
                        SyntaxFactory.IdentifierName(apiConverterMethodName))).WithArgumentList(GeneratorUtilities.ToArgumentList(expression));
        }

        /// <summary>
        /// Builds the same qualified member access as ConvertDVXFType but leaves it without
        /// arguments. Callers such as the font builders attach their own list with
        /// WithArgumentList.
        /// </summary>
        internal static InvocationExpressionSyntax CreateAPIConverterInvocation(string apiConverterMethodName)
        {
            return SyntaxFactory.InvocationExpression(
                    SyntaxFactory.MemberAccessExpression(
                        SyntaxKind.SimpleMemberAccessExpression,
                        SyntaxFactory.QualifiedName(
                            SyntaxFactory.QualifiedName(
                                SyntaxFactory.QualifiedName(
                                    SyntaxFactory.IdentifierName("Infragistics"),
                                    SyntaxFactory.IdentifierName("XamarinForms")),
                                SyntaxFactory.IdentifierName("Controls")),
                            SyntaxFactory.IdentifierName("XFAPIConverter")),
                        SyntaxFactory.IdentifierName(apiConverterMethodName)));
        }

        /// <summary>
        /// The first set maps three generator attributes to the XamWrapper attribute types. The
        /// second maps only two, SuppressWidgetMember and Widget, to the Xam attribute types, with
        /// no widget-namespace entry.
        /// </summary>
        internal override GeneratorAttributeInfo CreateAttributeInfo()
        {
            return new GeneratorAttributeInfo(
                new Tuple<GeneratorAttribute, Type>[] 
                {
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(XamWrapperSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(XamWrapperWidgetNamespaceAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(XamWrapperWidgetAttribute)),
                },
                new Tuple<GeneratorAttribute, Type>[] 
                {
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(XamSuppressWidgetMemberAttribute)),
                    Tuple.Create(GeneratorAttribute.Widget, typeof(XamWidgetAttribute)),
                });
        }

        internal override TypeBuilderBase CreateTypeBuilder()
        {
            return new XamarinFormsTypeBuilder(this);
        }

        /// <summary>
        /// Handles only properties whose type is exactly the font-info type; every other property,
        /// and any font-info property without widget font info, goes to the base implementation.
        /// </summary>
        internal override ImmutableArray<SplitPropertyItem> CreateSplitPropertyInfo(IPropertySymbol symbol, string[] substitutions)
        {
            if (symbol.Type.Equals(this.FontInfoType))
            {
                // A null result means the property has no widget font info, and control falls
                // through to the base call.
                var widgetFontInfo = AttributeInfo.GetWidgetFontInfo(symbol);
                if (widgetFontInfo != null &&
                    symbol.Type.Equals(this.FontInfoType))
                {
                    // From the tuple, Item1 goes to CreateSplitItemsFromWidgetFont and Item2 is
                    // the description format. Item3 and Item4 are the default family and size, and
                    // Item5 with Item6 select the default style.
                    ExpressionSyntax defaultFontFamily = CreateLiteral(widgetFontInfo.Item3);
                    ExpressionSyntax defaultFontSize = CreateLiteral(widgetFontInfo.Item4);
                    // GetDefaultStyle chooses among None, Bold, Italic and (Bold | Italic) from
                    // Item5 and Item6.
                    ExpressionSyntax defaultFontStyle = GeneratorUtilities.GetDefaultStyle(widgetFontInfo.Item5, widgetFontInfo.Item6, FontAttributesNone, FontAttributesBold, FontAttributesItalic, FontAttributesBoldItalic);

                    // The substitutions array fills the format's placeholders. If the format holds
                    // more placeholders than substitutions, String.Format throws FormatException.
                    var descriptionFormat = substitutions != null ? String.Format(widgetFontInfo.Item2, substitutions) : widgetFontInfo.Item2;
                    
                    // The family and attributes parts always get their defaults. The size part
                    // gets its default only when Item4 has a value, and null otherwise.
                    return this.CreateSplitItemsFromWidgetFont(symbol, widgetFontInfo.Item1, descriptionFormat, defaultFontFamily, defaultFontSize, defaultFontStyle,
                        this._fontPropertyItems
                                .WithDefaultValues(FontFamilyPropertySuffix, defaultFontFamily)
                                .WithDefaultValues(FontSizePropertySuffix, widgetFontInfo.Item4.HasValue ? defaultFontSize : null)
                                .WithDefaultValues(FontAttributesPropertySuffix, defaultFontStyle));
                }
            }

            return base.CreateSplitPropertyInfo(symbol, substitutions);
        }

        /// <summary>
        /// Accepts anything the base accepts, and additionally double, int and the Core Rect, Point
        /// and Thickness types. For example, an Infragistics.Core.Rect property passes here, while
        /// an Infragistics.Portable.Rect property passes only if the base accepts it.
        /// </summary>
        internal override bool IsValidPixelBasedPropertyType(IGTypeSymbol propertyType)
        {
            if (base.IsValidPixelBasedPropertyType(propertyType))
            {
                return true;
            }
            return propertyType.SpecialType == SpecialType.System_Double ||
                   propertyType.SpecialType == SpecialType.System_Int32 ||
                   propertyType.TypeSymbol.Equals(this.CoreRectType) ||
                   propertyType.TypeSymbol.Equals(this.CorePointType) ||
                   propertyType.TypeSymbol.Equals(this.CoreThicknessType);
        }

        /// <summary>
        /// A null symbol returns false without touching the cache. Any other symbol is looked up
        /// once, and the stored answer is returned on every later call.
        /// </summary>
        internal bool IsXamarinFormsWrapperType(INamedTypeSymbol symbol)
        {
            var cacheValue = false;
            if (symbol != null &&
                !_isXamarinFormsWrapper.TryGetValue(symbol, out cacheValue))
            {
                // The attribute is found by name through GetInheritedAttribute.
                var attribute = AttributeUtilities.GetInheritedAttribute(symbol, typeof(XamWrapperAttribute).Name);
                // The chained assignment stores the result in the cache and in the returned local
                // in one step.
                _isXamarinFormsWrapper[symbol] = cacheValue = attribute != null;
            }
            return cacheValue;
        }

        /// <summary>
        /// A type owns a mediator only when it is a wrapper type and IsWidgetElement is false for
        /// it.
        /// </summary>
        internal bool OwnsMediator(INamedTypeSymbol symbol)
        {
            return this.IsXamarinFormsWrapperType(symbol) && !IsWidgetElement(symbol);
        }
        
        protected override string PlatformName
        {
            get
            {
                return "Xamarin Forms";
            }
        }

        /// <summary>
        /// Removals apply only to members the base already includes. Members of non-wrapper types
        /// are never removed by this override.
        /// </summary>
        protected internal override bool ShouldIncludeMember(ISymbol symbol)
        {
            var includeMember = base.ShouldIncludeMember(symbol);
            if (includeMember)
            {
                switch (symbol.Kind)
                {
                    case SymbolKind.Method:

                        // On wrapper types, static constructors and overrides are excluded. The
                        // second switch below still runs for them, but it can only return false
                        // too.
                        if (IsXamarinFormsWrapperType(symbol.ContainingType))
                        {
                            var method = (IMethodSymbol)symbol;
                            if (method.MethodKind == MethodKind.StaticConstructor)
                            {
                                includeMember = false;
                            }
                            else if (method.IsOverride)
                            {
                                includeMember = false;
                            }
                        }

                        break;
                    case SymbolKind.Field:
                        var field = (IFieldSymbol)symbol;
                        // Constants declared on wrapper types are excluded; non-const fields
                        // continue to the second switch.
                        if (field.IsConst &&
                            IsXamarinFormsWrapperType(symbol.ContainingType))
                        {
                            return false;
                        }
                        
                        break;
                    case SymbolKind.Event:
                        var eventSymbol = (IEventSymbol)symbol;
                        // On wrapper types, events for which IsINPCEvent is true are excluded.
                        if (this.IsXamarinFormsWrapperType(symbol.ContainingType) &&
                            IsINPCEvent(eventSymbol))
                        {
                            return false;
                        }
                        break;
                }

                switch (symbol.Kind)
                {
                    case SymbolKind.Event:
                    case SymbolKind.Field:
                    case SymbolKind.Method:
                    case SymbolKind.Property:
                        // On a wrapper type, a member is dropped when GetActualMemberSymbol
                        // returns a different symbol. The != here compares the two interface
                        // references.
                        var actualTypeMember = ApiGenerator.GetActualMemberSymbol(symbol);
                        if (IsXamarinFormsWrapperType(symbol.ContainingType) &&
                            actualTypeMember != symbol)
                        {
                            return false;
                        }
                        break;
                }
            }
            return includeMember;
        }

        /// <summary>
        /// The ConvertFrom name is ToXFExternalObject and the ConvertTo name is
        /// FromXFExternalObject.
        /// </summary>
        protected override string WidgetUtilitiesConvertFromMethodName { get { return "ToXFExternalObject"; } }
        protected override string WidgetUtilitiesConvertToMethodName { get { return "FromXFExternalObject"; } }
        /// <summary>
        /// Roslyn syntax nodes are immutable, so these static nodes are reused across every
        /// generated tree.
        /// </summary>
        internal static readonly NameSyntax TypeConverterType = SyntaxFactory.ParseName("Xamarin.Forms.TypeConverterAttribute");
        /// <summary>
        /// Static initializers run in textual order, so FontAttributesType must stay above the
        /// fields built from it, or they would see null.
        /// </summary>
        internal static readonly NameSyntax FontAttributesType = SyntaxFactory.ParseName("Xamarin.Forms.FontAttributes");
        internal static readonly ExpressionSyntax FontAttributesNone = GeneratorUtilities.CreateSimpleMemberAccess(FontAttributesType, "None");
        internal static readonly ExpressionSyntax FontAttributesBold = GeneratorUtilities.CreateSimpleMemberAccess(FontAttributesType, "Bold");
        internal static readonly ExpressionSyntax FontAttributesItalic = GeneratorUtilities.CreateSimpleMemberAccess(FontAttributesType, "Italic");
        /// <summary>
        /// The parentheses keep Bold | Italic grouped when it is inserted into a larger generated
        /// expression.
        /// </summary>
        internal static readonly ExpressionSyntax FontAttributesBoldItalic = SyntaxFactory.ParenthesizedExpression(
                                                                                SyntaxFactory.BinaryExpression(
                                                                                    SyntaxKind.BitwiseOrExpression,
                                                                                    FontAttributesBold,
                                                                                    FontAttributesItalic));
        /// <summary>
        /// Assigned in the constructor and compared against property types in
        /// CreateSplitPropertyInfo.
        /// </summary>
        internal readonly INamedTypeSymbol FontInfoType;
        internal const string FontPropertySuffix = "Font";
        internal const string FontFamilyPropertySuffix = "FontFamily";
        internal const string FontSizePropertySuffix = "FontSize";
        internal const string FontAttributesPropertySuffix = "FontAttributes";

        private readonly INamedTypeSymbol CoreThicknessType;
        private readonly INamedTypeSymbol CoreRectType;
        private readonly INamedTypeSymbol CorePointType;
    }
}
