/*
 * Shared base for the Xamarin native generators. It splits any property of type
 * Infragistics.Portable.FontInfo that carries widget font info into separate font properties. The
 * constructor resolves the FontInfo type, asks the subclass once for its font split items and
 * registers the core type conversions. For each such property, CreateSplitPropertyInfo builds
 * family, size and style defaults from the widget font info and attaches them to the cached items.
 * It then hands everything to CreateSplitItemsFromWidgetFont; other properties go to the base
 * class.
 */
using System;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Defines an ApiGenerator specific to Xamarin (base for both Android and iOS).
    /// </summary>
    internal abstract class XamarinNativeApiGenerator : ApiGenerator
    {
        /// <summary>
        /// Built once in the constructor by the subclass and shared by every split font property of
        /// this generator.
        /// </summary>
        private readonly ImmutableArray<SplitPropertyItemDefinition> _fontPropertyItems;
        internal readonly INamedTypeSymbol FontInfoType;

        protected XamarinNativeApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
            // Resolved before CreateFontSplitPropertyItems runs, so an override can already read
            // it.
            this.FontInfoType = this.Compilation.GetTypeByMetadataName("Infragistics.Portable.FontInfo");

            // This abstract call runs from the constructor, so the subclass override executes
            // before the subclass's own constructor body.
            this._fontPropertyItems = this.CreateFontSplitPropertyItems();

            Converters.AddCoreConverters(this);
        }

        protected abstract ImmutableArray<SplitPropertyItemDefinition> CreateFontSplitPropertyItems();

        protected abstract string SplitFontFamilyPropertySuffix { get; }
        protected abstract string SplitFontSizePropertySuffix { get; }
        protected abstract string SplitFontStylePropertySuffix { get; }

        protected abstract ExpressionSyntax SplitFontStyleNone { get; }
        protected abstract ExpressionSyntax SplitFontStyleBold { get; }
        protected abstract ExpressionSyntax SplitFontStyleItalic { get; }
        protected abstract ExpressionSyntax SplitFontStyleBoldItalic { get; }

        internal override ImmutableArray<SplitPropertyItem> CreateSplitPropertyInfo(IPropertySymbol symbol, string[] substitutions)
        {
            if (symbol.Type.Equals(this.FontInfoType))
            {
                // Item1 and the description go straight to CreateSplitItemsFromWidgetFont. Item3
                // and Item4 become literal default family and size, and Item5 and Item6 go with
                // the four style expressions to GetDefaultStyle.
                var fontInfo = AttributeInfo.GetWidgetFontInfo(symbol);
                if (fontInfo != null && symbol.Type.Equals(this.FontInfoType))
                {
                    ExpressionSyntax defaultFontFamilyExpression = CreateLiteral(fontInfo.Item3);
                    ExpressionSyntax defaultFontSizeExpression = CreateLiteral(fontInfo.Item4);
                    ExpressionSyntax defaultFontStyleExpression = GeneratorUtilities.GetDefaultStyle(fontInfo.Item5, fontInfo.Item6,
                                                                                                     this.SplitFontStyleNone, 
                                                                                                     this.SplitFontStyleBold, 
                                                                                                     this.SplitFontStyleItalic, 
                                                                                                     this.SplitFontStyleBoldItalic);
                    // Substitutions fill the {0}, {1}… placeholders in the declared description. For
                    // example, "Font for {0}" with ["title"] gives "Font for title". When
                    // substitutions is null, the description is used unchanged.
                    string description = substitutions != null ? string.Format(fontInfo.Item2, substitutions) : fontInfo.Item2;

                    // The three nested WithDefaultValues calls attach the family default first,
                    // then size, then style, each keyed by its suffix. When Item4 is null the size
                    // default is passed as null, although the size literal still goes to
                    // CreateSplitItemsFromWidgetFont.
                    return this.CreateSplitItemsFromWidgetFont(symbol, fontInfo.Item1, description,
                                                               defaultFontFamilyExpression, defaultFontSizeExpression, defaultFontStyleExpression,
                                                               SplitPropertyUtilities.WithDefaultValues(
                                                                    SplitPropertyUtilities.WithDefaultValues(
                                                                        SplitPropertyUtilities.WithDefaultValues(this._fontPropertyItems, 
                                                                                                                 this.SplitFontFamilyPropertySuffix, defaultFontFamilyExpression),
                                                                        this.SplitFontSizePropertySuffix, fontInfo.Item4 == null ? null : defaultFontSizeExpression),
                                                                   this.SplitFontStylePropertySuffix, defaultFontStyleExpression));

                }
            }

            // Reached for any property not of the FontInfo type, or for a FontInfo property that
            // has no widget font info.
            return base.CreateSplitPropertyInfo(symbol, substitutions);
        }
        
        /// <summary>
        /// Every generator derived from this class asks for INotifyPropertyChanged to be
        /// implemented, unless a subclass overrides this again.
        /// </summary>
        protected internal override bool ShouldImplementINotifyPropertyChanged()
        {
            return true;
        }
    }
}
