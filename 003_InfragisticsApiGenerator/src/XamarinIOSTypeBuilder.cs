/*
 * Specializes the Xamarin native type builder for iOS widget elements, meaning classes that
 * IsWidgetElement accepts. For them it adds a Foundation Register attribute to the generated
 * class, plus DesignTimeVisible(true) on main widgets, and Export and Browsable attributes to
 * settable properties of exportable types. It also adds an IntPtr handle constructor and forces
 * weak event handlers. Each override starts from or falls back to the base implementation, so
 * non-widget types are generated exactly as the base builder does. CanExportType is the private
 * filter that decides which property types may receive Export.
 */
using System;
using System.IO;
using Microsoft.Build.Utilities;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Editing;
using static Microsoft.CodeAnalysis.CSharp.SyntaxFactory;

namespace Infragistics.ApiGenerator
{
    internal class XamarinIOSTypeBuilder : XamarinNativeTypeBuilder
    {
        /// <summary>
        /// Roslyn name nodes built once and reused for every attribute emitted; QualifiedName here
        /// produces Foundation.RegisterAttribute.
        /// </summary>
        private static readonly NameSyntax RegisterAttributeType = QualifiedName(IdentifierName("Foundation"), IdentifierName("RegisterAttribute"));
        private static readonly NameSyntax ExportAttributeType = QualifiedName(IdentifierName("Foundation"), IdentifierName("ExportAttribute"));
        /// <summary>
        /// ParseName with consumeFullText set to true parses the whole dotted string as a single
        /// qualified name.
        /// </summary>
        private static readonly NameSyntax DesignTimeVisibleAttributeType = ParseName("System.ComponentModel.DesignTimeVisibleAttribute", 0, true);
        private static readonly NameSyntax BrowsableAttributeType = ParseName("System.ComponentModel.BrowsableAttribute", 0, true);

        public XamarinIOSTypeBuilder(XamarinIOSApiGenerator generator) 
            : base(generator)
        {
        }

        /// <summary>
        /// Widget elements get one extra constructor taking an IntPtr handle and forwarding it to
        /// the base constructor. It is protected on abstract symbols and public otherwise.
        /// </summary>
        protected override void AddPrimaryClassConstructors(ClassDefinition definition, INamedTypeSymbol symbol, GeneratorTypeInfo baseTypeInfo, GeneratorTypeInfo typeInfo, NameSyntax internalObjectFullType)
        {
            if (IsWidgetElement(symbol))
            {
                SyntaxTokenList publicMethodModifiers = symbol.IsAbstract ? GeneratorUtilities.ProtectedTokenList : GeneratorUtilities.PublicTokenList;
                
                this.AddMultiplePrimaryConstructors(definition, symbol, baseTypeInfo, typeInfo, internalObjectFullType,
                    Tuple.Create(GeneratorUtilities.ToParameterList("handle", GeneratorUtilities.IntPtr), 
                                GeneratorUtilities.ToArgumentList(IdentifierName("handle")), 
                                publicMethodModifiers,
                                DocumentCommentUtilities.AddParam(DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("A constructor used when creating managed representations of unmanaged objects; Called by the runtime.")), "handle", DocumentCommentUtilities.CreateLiteral("Pointer (handle) to the unmanaged object.")))
                    );

                // With no base type info, AddMultiplePrimaryConstructors has already emitted the
                // default constructor, the ctor-impl method and CreateImplementationInstance, so
                // the base path is skipped. Widgets that have a base type, and all non-widgets,
                // still continue to base.AddPrimaryClassConstructors.
                if (baseTypeInfo == null)
                {
                    return;
                }
            }

            base.AddPrimaryClassConstructors(definition, symbol, baseTypeInfo, typeInfo, internalObjectFullType);
        }

        /// <summary>
        /// Accepts widget-element classes, string, and any struct except DateTime and
        /// Nullable&lt;T&gt;. Null, enums, other classes and every other type kind give false. For
        /// example, an int property passes as a struct, while a DateTime? property is Nullable_T
        /// and is rejected.
        /// </summary>
        private bool CanExportType(IGTypeSymbol type)
        {
            if (type != null)
            {
                switch (type.TypeKind)
                {
                    case TypeKind.Class:
                        if (this.IsWidgetElement((INamedTypeSymbol)type.TypeSymbol))
                        {
                            return true;
                        }

                        if (type.SpecialType == SpecialType.System_String)
                        {
                            return true;
                        }

                        // Classes that are neither widget elements nor string fall through to the
                        // final false.
                        break;
                    case TypeKind.Enum:
                        return false;
                    case TypeKind.Struct:
                        if (type.SpecialType == SpecialType.System_DateTime
                            || type.SpecialType == SpecialType.System_Nullable_T)
                        {
                            return false;
                        }

                        return true;
                    default:
                        break;
                }
            }
            
            return false;
        }

        /// <summary>
        /// Starts from the base definition and only appends attribute lists for widget elements;
        /// other types come back unchanged.
        /// </summary>
        protected override ClassDefinition CreateClassDefinition(INamedTypeSymbol symbol)
        {
            var definition = base.CreateClassDefinition(symbol);
            if (IsWidgetElement(symbol))
            {
                // specify: [Register("XamValueDisplayCell")]
                definition.AddAttributeLists(GeneratorUtilities.ToAttributeList(RegisterAttributeType, GeneratorUtilities.CreateLiteralExpression(Generator.GetTypeInfo(symbol).Name)));

                // main widgets also get: [DesignTimeVisible (true)]
                if (Generator.AttributeInfo.HasMainWidgetAttribute(symbol))
                {
                    definition.AddAttributeLists(GeneratorUtilities.ToAttributeList(DesignTimeVisibleAttributeType, GeneratorUtilities.CreateLiteralExpression(true)));
                }
            }

            return definition;
        }

        /// <summary>
        /// Export and Browsable are added only when all five checks pass. The symbol must be a
        /// property that needs a setter, be its own actual member symbol, sit in a widget-element
        /// type, and have a type CanExportType accepts. The Export name is newPropertyName, so a
        /// renamed or split property is exported under its generated name.
        /// </summary>
        protected override AttributeListSyntax GetAdditionalPropertyAttributes(ISymbol originalSymbol, IGTypeSymbol propertyType, string newPropertyName, SplitPropertyItem splitPropertyItem)
        {
            var attributes = base.GetAdditionalPropertyAttributes(originalSymbol, propertyType, newPropertyName, splitPropertyItem);

            var property = originalSymbol as IPropertySymbol;
            if (property != null
                    && Generator.NeedsPropertySetter(property, splitPropertyItem)
                    && property == ApiGenerator.GetActualMemberSymbol(property)
                    && this.IsWidgetElement(originalSymbol.ContainingType)
                    && this.CanExportType(propertyType))
            {
                // The base may return null when it adds nothing, so an empty list is created to
                // receive the attributes. The result is reassigned because syntax lists are
                // immutable.
                if (attributes == null)
                {
                    attributes = AttributeList();
                }

                attributes = attributes.AddAttributes(
                    GeneratorUtilities.ToAttribute(ExportAttributeType, GeneratorUtilities.CreateLiteralExpression(newPropertyName)),
                    GeneratorUtilities.ToAttribute(BrowsableAttributeType, GeneratorUtilities.CreateLiteralExpression(true)));
            }

            return attributes;
        }

        /// <summary>
        /// Widget types always use weak event handlers, in addition to whatever types the base
        /// already selects.
        /// </summary>
        protected override bool ShouldUseWeakEventHandler(INamedTypeSymbol type)
        {
            return base.ShouldUseWeakEventHandler(type)
                || this.IsWidgetElement(type);
        }
    }
}
