/*
 * Generates property-id enums and change-forwarding handlers for classes marked with the
 * WfWidgetPropertyChangeId attribute. GetPropertyInfo resolves and caches one record per class,
 * and shares one EnumerationInfo per public enum name across every class that names it. As the
 * type builder creates properties, OnCreatePropertyItem records each generated name.
 * OnExitTypeDefinition then emits a private handler that maps PropertyChanged names to
 * NotifyPropChange calls, and AddPrimaryClassConstructorStatements adds the constructor code that
 * hooks that handler up. AddPropertyChangeEnums emits the enums, so it only includes names
 * recorded before it is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;
using System.Text;

namespace Infragistics.ApiGenerator
{
    internal class WinFormPropertyChangeIdBuilder
    {
        /// <summary>
        /// Holds one class's property names. Properties maps each generated property name to its
        /// source symbol, so one symbol can appear under several names; OnExitTypeDefinition groups
        /// them back by symbol.
        /// </summary>
        private class EnumPropertyInfo
        {
            internal EnumPropertyInfo(EnumerationInfo enumInfo)
            {
                this.EnumInfo = enumInfo;
                this.Properties = new Dictionary<String, IPropertySymbol>();
            }

            internal readonly EnumerationInfo EnumInfo;
            internal readonly Dictionary<String, IPropertySymbol> Properties;
        }

        /// <summary>
        /// Holds one per public enum full name, shared by all classes whose attribute names that
        /// enum. TypeProperties gathers each class's record so that the emitted enum holds the
        /// union of their names.
        /// </summary>
        private class EnumerationInfo
        {
            internal EnumerationInfo(String publicFullName, String publicNamespace, String internalFullName, EnumDeclarationSyntax declaration)
            {
                this.PublicFullName     = publicFullName;
                this.PublicNamespace    = publicNamespace;
                this.InternalFullName   = internalFullName;
                this.Declaration        = declaration;
                this.TypeProperties     = new List<EnumPropertyInfo>();
                this.InternalEnumMembers = new List<String>();
            }

            public readonly String PublicFullName;
            public readonly String PublicNamespace;
            public readonly String InternalFullName;
            public readonly EnumDeclarationSyntax Declaration;
            public readonly List<EnumPropertyInfo> TypeProperties;
            public readonly List<String> InternalEnumMembers;
        }

        internal WinFormPropertyChangeIdBuilder(TypeBuilder typeBuilder)
        {
            this._propertyInfosForType  = new Dictionary<INamedTypeSymbol, EnumPropertyInfo>();
            this._enumInfosForName      = new Dictionary<String, EnumerationInfo>();
            this._typeBuilder           = typeBuilder;
        }

        /// <summary>
        /// For each enum, merges the internal enum's member names with every class's property names
        /// and adds them to the declaration. A set removes duplicates, and the list is then sorted
        /// with the default string comparer. For example, internal members {B} and properties {A,
        /// B} give members A, B. No member gets an explicit value, so values follow sorted
        /// position.
        /// </summary>
        internal void AddPropertyChangeEnums(CompilationBuilder builder)
        {
            var uniqueProperties = new System.Collections.Generic.HashSet<String>();

            foreach (var enumInfo in this._enumInfosForName.Values)
            {
                // The set is reused for each enum, so clearing it keeps names from one enum out of
                // the next.
                uniqueProperties.Clear();
                foreach (var m in enumInfo.InternalEnumMembers)
                {
                    uniqueProperties.Add(m);
                }

                foreach (var propInfo in enumInfo.TypeProperties)
                {
                    foreach (var p in propInfo.Properties)
                    {
                        uniqueProperties.Add(p.Key);
                    }
                }

                var declaration = enumInfo.Declaration;
                var members = uniqueProperties.ToList();
                members.Sort();

                foreach (var member in members)
                {
                    var m = SyntaxFactory.EnumMemberDeclaration(member);

                    var commentTrivia = DocumentCommentUtilities.CreateSingleLineComment(
                        DocumentCommentUtilities.CreateLiteral(member));

                    m = GeneratorUtilities.AddLeadingTrivia(m, SyntaxFactory.Trivia(commentTrivia));

                    // Syntax nodes are immutable, so AddMembers returns a new declaration that
                    // must replace the old one.
                    declaration = declaration.AddMembers(m);
                }

                // The namespace comes from the part of the attribute's full name before the last
                // dot.
                builder.AddType(enumInfo.PublicNamespace, declaration, GeneratedTypeKind.MainPublicType);
            }
        }

        /// <summary>
        /// Only attributed types get these statements. They subscribe the generated handler to
        /// property-change notifications from the "_implementation" member, using the same method
        /// name that OnExitTypeDefinition declares.
        /// </summary>
        internal void AddPrimaryClassConstructorStatements(List<StatementSyntax> ctorStatements, INamedTypeSymbol symbol, Boolean isBaseConstructor)
        {
            var info = this.GetPropertyInfo(symbol);
            if (info != null)
            {
                var statements = GeneratorUtilities.GetHookInpcPropertyChangedStatements(
                    SyntaxFactory.IdentifierName("_implementation"),
                    SyntaxFactory.IdentifierName(Implementation_PropChangedMethodImpl),
                    "inpc",
                    true);

                ctorStatements.AddRange(statements);
            }
        }

        /// <summary>
        /// Records the generated name for the source property when its class is attributed.
        /// Dictionary.Add throws if the same generated name arrives twice for one class. A property
        /// under a conditional define is logged as an error but still recorded.
        /// </summary>
        internal void OnCreatePropertyItem(IPropertySymbol symbol, String newPropertyName, SplitPropertyItem splitPropertyItem)
        {
            var info = this.GetPropertyInfo(symbol.ContainingType);
            if (info != null)
            {
                this._typeBuilder.Generator.LogErrorIf(!String.IsNullOrEmpty(this._typeBuilder.Generator.GetIfDef(symbol)), "The API Generator needs to be updated to support conditional properties that are used for a property id enum");
                info.Properties.Add(newPropertyName, symbol);
            }
        }

        /// <summary>
        /// Emits a private handler taking (object sender, PropertyChangedEventArgs e). If
        /// e.PropertyName is not null or empty, the handler switches on it, with one case per
        /// source property name. For example, symbol Size recorded under names X and Y gives: case
        /// "Size": NotifyPropChange(Enum.X); NotifyPropChange(Enum.Y); break;
        /// </summary>
        internal void OnExitTypeDefinition(INamedTypeSymbol symbol, TypeDefinition definition)
        {
            var info = this.GetPropertyInfo(symbol);
            if (info != null)
            {
                var enumBaseIdentifier = SyntaxFactory.IdentifierName("e");
                var enumBaseMember = SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, enumBaseIdentifier,
                    SyntaxFactory.IdentifierName("PropertyName"));

                var switchStatement = SyntaxFactory.SwitchStatement(enumBaseMember);
                var enumIdentifier = SyntaxFactory.ParseName(info.EnumInfo.PublicFullName);

                // First break down our map of property info sorted by actual IPropertySymbol
                var propInfo = new Dictionary<IPropertySymbol, List<String>>();
                foreach (var pair in info.Properties)
                {
                    List<String> names;
                    if (!propInfo.TryGetValue(pair.Value, out names))
                    {
                        propInfo[pair.Value] = names = new List<string>();
                    }

                    names.Add(pair.Key);
                }

                // Cases are ordered by source property name and the names within each case are
                // sorted, so the output does not depend on dictionary order.
                foreach (var prop in propInfo.OrderBy(p => p.Key.Name))
                {
                    var props = prop.Value;
                    props.Sort();

                    var statements = new List<StatementSyntax>();

                    // When the property needs a resolved flatten helper, the call to that helper
                    // (passed false) is placed before the notifications in the case.
                    if (this._typeBuilder.NeedsSyncFlattenHelperMethodsResolved(prop.Key))
                    {
                        var helperName = this._typeBuilder.Generator.FlattenedPropertyHelper.GetSyncFlattenedMethodName(prop.Key);
                        statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(helperName, true,
                            GeneratorUtilities.CreateLiteralExpression(false).ToArgumentList()));
                    }

                    foreach (var name in props)
                    {
                        statements.Add(SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(
                            GeneratorUtilities.CreateThisOrBaseMemberAccess("NotifyPropChange", true),
                                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, enumIdentifier, SyntaxFactory.IdentifierName(name))
                                .ToArgumentList())));
                    }

                    // C# does not allow one switch section to fall through into the next, so each
                    // section must end in break.
                    statements.Add(SyntaxFactory.BreakStatement());

                    switchStatement = switchStatement.AddSections(
                        SyntaxFactory.SwitchSection(
                            SyntaxFactory.SingletonList<SwitchLabelSyntax>(
                                SyntaxFactory.CaseSwitchLabel(GeneratorUtilities.CreateLiteralExpression(prop.Key.Name))),
                        SyntaxFactory.List(statements)));
                }

                var ifBody = SyntaxFactory.Block(switchStatement);
                var methodDeclaration = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, Implementation_PropChangedMethodImpl)
                            .WithModifiers(GeneratorUtilities.PrivateTokenList)
                            .WithParameterList(
                                GeneratorUtilities.ToParameterList(
                                    GeneratorUtilities.ToParameter("sender", GeneratorUtilities.Object),
                                    GeneratorUtilities.ToParameter("e", GeneratorUtilities.PropertyChangedEventArgs)))
                            .AddBodyStatements(
                                SyntaxFactory.IfStatement(SyntaxFactory.PrefixUnaryExpression(
                                    SyntaxKind.LogicalNotExpression, GeneratorUtilities.IsStringNullOrEmpty(enumBaseMember)),
                                ifBody));

                // It is registered under the same constant name that the constructor hook refers
                // to.
                definition.Methods.Add(new MemberDeclarationItem(Implementation_PropChangedMethodImpl, methodDeclaration, null));
            }
        }

        private static AttributeData GetPropertyIdAttrib(INamedTypeSymbol symbol)
        {
            return AttributeUtilities.GetAttribute(symbol.GetAttributes(), PropertyChangeAttribName);
        }

        /// <summary>
        /// Results are cached per type, including null for types without the attribute, so the
        /// attribute lookup runs only once per type. The first constructor argument is the public
        /// enum's full name, and an optional second one is the internal enum's metadata name. The
        /// first class to name an enum creates its declaration. A full name of A.B.Color gives
        /// namespace A.B and type Color, while a name with no dot gives an empty namespace.
        /// </summary>
        private EnumPropertyInfo GetPropertyInfo(INamedTypeSymbol symbol)
        {
            EnumPropertyInfo retVal;
            if (!this._propertyInfosForType.TryGetValue(symbol, out retVal))
            {
                var attrib = GetPropertyIdAttrib(symbol);
                if (attrib != null)
                {
                    // The error is logged, but processing continues and the type still gets a
                    // record.
                    if (!String.IsNullOrEmpty(this._typeBuilder.Generator.GetIfDef(symbol)))
                    {
                        this._typeBuilder.Generator.LogError(symbol, "The API Generator needs to be updated to support conditional properties that support a property id enum");
                    }

                    var publicName = GeneratorUtilities.GetString(attrib.ConstructorArguments[0]);
                    var internalName = String.Empty;

                    // A single-argument attribute leaves internalName empty, which the check below
                    // treats as having no internal enum.
                    if (attrib.ConstructorArguments.Count() == 2)
                        internalName = GeneratorUtilities.GetString(attrib.ConstructorArguments[1]);

                    EnumerationInfo info;
                    if (!this._enumInfosForName.TryGetValue(publicName, out info))
                    {
                        var index = publicName.LastIndexOf('.');
                        var publicNamespace = String.Empty;
                        var typeName = publicName;
                        if (index >= 0)
                        {
                            publicNamespace = publicName.Substring(0, index);
                            typeName = publicName.Substring(index + 1);
                        }

                        EnumDeclarationSyntax declaration = SyntaxFactory.EnumDeclaration(typeName)
                            .WithModifiers(GeneratorUtilities.PublicTokenList);

                        declaration = GeneratorUtilities.AddLeadingTrivia(declaration, SyntaxFactory.Trivia(
                            DocumentCommentUtilities.CreateSingleLineComment(
                            DocumentCommentUtilities.CreateLiteral("Constants which identify properties."))));

                        info = new EnumerationInfo(publicName, publicNamespace, internalName, declaration);
                        retVal = new EnumPropertyInfo(info);

                        this._enumInfosForName[publicName] = info;

                        // If we have an internal name, store away the static members of that type
                        // so they are included in the generated enumeration
                        if (!String.IsNullOrEmpty(internalName))
                        {
                            var internalSymbol = this._typeBuilder.Generator.Compilation.GetTypeByMetadataName(internalName);
                            if (internalSymbol == null)
                            {
                                this._typeBuilder.Generator.LogError(symbol, String.Format("Unable to locate the type information for the internal enumeration '{0}' specified by the {1} attribute.", internalName, PropertyChangeAttribName));
                            }
                            else if (internalSymbol.TypeKind != TypeKind.Enum)
                            {
                                this._typeBuilder.Generator.LogError(symbol, String.Format("The type '{0}' specified as the internal enumeration for the {1} attribute is not an enumeration.", internalName, PropertyChangeAttribName));
                            }
                            else
                            {
                                // An enum's members are exposed as static fields, so this filter
                                // keeps only its named constants; only their names are copied.
                                var members = internalSymbol.GetMembers().Where(m => m is IFieldSymbol && m.IsStatic);
                                foreach (var m in members)
                                {
                                    info.InternalEnumMembers.Add(m.Name);
                                }
                            }
                        }
                    }
                    else
                    {
                        // On a mismatch the error is logged, and the internal name stored by the
                        // first class is kept.
                        if (!String.Equals(info.InternalFullName, internalName))
                        {
                            this._typeBuilder.Generator.LogError(symbol, "The name for the internal enumeration used to populate the property change enumeration is different than that specified on a different class.");
                        }

                        retVal = new EnumPropertyInfo(info);
                    }

                    info.TypeProperties.Add(retVal);
                }

                // Null is stored too, so later calls for unattributed types skip the attribute
                // lookup.
                this._propertyInfosForType[symbol] = retVal;
            }

            return retVal;
        }

        /// <summary>
        /// Returns true when the property's declaring class has the attribute. As a side effect,
        /// the first call for a class registers its enum info.
        /// </summary>
        internal bool WillCreatePropertyIds(IPropertySymbol symbol)
        {
            return this.GetPropertyInfo(symbol.ContainingType) != null;
        }

        private readonly Dictionary<INamedTypeSymbol, EnumPropertyInfo> _propertyInfosForType;
        private readonly Dictionary<String, EnumerationInfo> _enumInfosForName;
        private readonly TypeBuilder _typeBuilder;

        private static readonly String PropertyChangeAttribName = typeof(System.Runtime.CompilerServices.WfWidgetPropertyChangeIdAttribute).Name;
        /// <summary>
        /// Both the constructor hook and the generated method declaration use this name, so they
        /// stay in sync.
        /// </summary>
        private const String Implementation_PropChangedMethodImpl = "OnImplementation_PropertyChangedImpl";
    }
}
