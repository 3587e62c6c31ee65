/*
 * Generates the C# partial-class syntax that links each generated class to its external object,
 * and it also adds a per-class event-change hook. CreateTypes first handles classes that have no
 * generator-known base type. For these it emits a partial class that implements the widget
 * interfaces. That class stores the external objects in fields, and its accessors return the
 * stored object or fall back to a call on ExternalObjectFactory. Then it adds the lazy-setter
 * partial for every symbol. After that it emits OnEventChanged/OnEventChangedImpl on the topmost
 * generated class in a chain that declares non-INPC events. The static helpers build the factory's
 * qualified name, read the widget namespace attribute, and emit RunClassConstructor statements for
 * referenced wrapper assemblies.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Reflection;
using System.Linq;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Implements <see cref="TypeBuilderBase" /> more specifically for C#
    /// </summary>
    internal class PclTypeBuilder : TypeBuilderBase
    {
        #region Private/internal members

        /// <summary>
        /// Name of the generated factory class; GetExternalObjectFactoryExpression qualifies it
        /// with the generator's compiler-services namespace.
        /// </summary>
        internal const string ExternalObjectFactoryClassName = "ExternalObjectFactory";
        /// <summary>
        /// Factory method invoked when the plain external object field or property is null; it
        /// receives the internal object via this.
        /// </summary>
        private const string ExternalObjectFactoryCreateName = "NativeFromInternal";
        private const string XFExternalObjectFactoryCreateName = "XfFromInternal";

        /// <summary>
        /// Field names exposed as internal constants for the other builders to use.
        /// </summary>
        internal const string TableFieldName = "Table";
        internal const string XFTableFieldName = "XFTable";

        /// <summary>
        /// The public hook is named OnEventChangedMethodName, and it forwards its event name to the
        /// partial method named OnEventChangedPartialMethodName.
        /// </summary>
        internal const string OnEventChangedMethodName = "OnEventChanged";
        internal const string OnEventChangedPartialMethodName = "OnEventChangedImpl";

        /// <summary>
        /// Backing field for the XF external object, which is held in a WeakReference and exposed
        /// through XfExternalObject.
        /// </summary>
        internal const string XFExternalObjectFieldName = "_xfExternalObject";
        internal const string XFExternalObjectPropertyName = "XfExternalObject";

        #endregion //Private members

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="PclTypeBuilder"/> class
        /// </summary>
        /// <param name="generator">The <see cref="IApiGenerator"/> for the type.</param>
        internal PclTypeBuilder(PclApiGenerator generator)
            : base(generator)
        {
        }
        #endregion //Constructor

        #region Internal Methods

        internal static string GetExternalObjectFactoryNamespace(ApiGenerator generator)
        {
            // Looks up WidgetNamespaceAttribute on the assembly being compiled.
            var widgetNamespaceAttribute = AttributeUtilities.GetAttribute(generator.Compilation.Assembly.GetAttributes(), typeof(WidgetNamespaceAttribute).Name);

            // Returns null when the attribute is absent; otherwise it returns the first
            // constructor argument as a string, which assumes the attribute has at least one
            // argument.
            return widgetNamespaceAttribute == null ? null : GeneratorUtilities.GetString(widgetNamespaceAttribute.ConstructorArguments[0]);
        }

        internal static ExpressionSyntax GetExternalObjectFactoryExpression(ApiGenerator generator)
        {
            // Produces a qualified name such as CompilerServicesNamespace.ExternalObjectFactory,
            // used as the receiver for the factory calls.
            return SyntaxFactory.QualifiedName(generator.CompilerServicesNamespace, SyntaxFactory.IdentifierName(PclTypeBuilder.ExternalObjectFactoryClassName));
        }

        /// <summary>
        /// Returns one statement per qualifying referenced assembly, of the form
        /// RuntimeHelpers.RunClassConstructor(typeof(Reg).TypeHandle), which forces that class's
        /// static constructor to run; the list is empty when no assembly qualifies.
        /// </summary>
        internal static List<StatementSyntax> GetExternalObjectRegistrationInitStatements(string externalObjectRegistrationClassName, TypeBuilderBase typeBuilder)
        {
            List<StatementSyntax> statements = new List<StatementSyntax>();

            NameSyntax runtimeHelpers = SyntaxFactory.ParseName("System.Runtime.CompilerServices.RuntimeHelpers");
            // Assemblies are ordered by name so the emitted statements come out in a stable order
            // from run to run.
            foreach (IAssemblySymbol assembly in GeneratorUtilities.GetReferencedAssemblies(typeBuilder.Generator.Compilation.Assembly, false, false).OrderBy(a => a.Name))
            {
                // Only assemblies marked with XamWrapperWidgetNamespaceAttribute get a
                // registration call.
                if (AttributeUtilities.GetAttribute(assembly.GetAttributes(), typeof(XamWrapperWidgetNamespaceAttribute).Name) != null)
                {
                    string namespaceName = typeBuilder.Generator.AttributeInfo.GetTargetNamespace(assembly, string.Empty);

                    // The type name comes from GetUniqueAssemblyClassName, so each assembly's
                    // registration class is referenced by its own distinct name in the target
                    // namespace.
                    statements.Add(
                        GeneratorUtilities.ToStatement(
                            GeneratorUtilities.CreateMethodInvocation("RunClassConstructor",
                                                                      runtimeHelpers,
                                                                      GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.TypeOfExpression(GeneratorUtilities.GetNamedType(AttributeUtilities.GetUniqueAssemblyClassName(assembly, externalObjectRegistrationClassName), namespaceName)),
                                                                                                                  "TypeHandle"))));
                }
            }

            return statements;
        }

        #endregion //Internal Methods

        #region Base Overrides

        #region CreateTypes
        /// <summary>
        /// Creates the type(s)
        /// </summary>
        /// <param name="builder">The <see cref="CompilationBuilder"/></param>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/> on which methods need to be implemented.</param>
        /// <param name="namespace">The target namespace.</param>
        public override void CreateTypes(CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace)
        {
            // Structs and interfaces skip this block and go straight to the lazy-setter and event
            // steps.
            if (Generator.ShouldCreateIWidgetInternalImplementation && symbol.TypeKind == TypeKind.Class)
            {
                // The declaration reuses the symbol's name and public type parameters, so it
                // merges as another part of the same partial class.
                var internalClass = SyntaxFactory.ClassDeclaration(symbol.Name)
                                                    .WithTypeParameterList(GetPublicTypeParameterList(symbol))
                                                    .WithModifiers(GeneratorUtilities.PartialTokenList);

                // Only classes whose base type is unknown to the generator get these members;
                // classes with a known base would otherwise redeclare interfaces and fields that
                // their base's partial already supplies.
                if (Generator.GetBaseTypeInfo(symbol) == null)
                {
                    // Public declared accessibility is what marks a type as a widget here. Such
                    // a type is itself the native object and acts as its own external object.
                    bool isWidget = symbol.DeclaredAccessibility == Accessibility.Public;

                    // Widgets also implement the external-object interface, since they serve as
                    // their own external object.
                    if (isWidget)
                        internalClass = internalClass.AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetExternalObjectType(false)));
                    internalClass = internalClass.AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetInternalObjectType(false)));
                    internalClass = internalClass.AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetInternalObjectType(true)));

                    // A WeakReference does not keep its target alive, so the XF external object
                    // can be collected independently of this instance.
                    internalClass = internalClass.AddMembers(GeneratorUtilities.CreateSingleVariableField(GeneratorUtilities.WeakReference, XFExternalObjectFieldName)
                                                                                       .WithModifiers(GeneratorUtilities.PrivateTokenList));
                    internalClass = internalClass.AddMembers(GeneratorUtilities.CreateWeakReferenceProperty(XFExternalObjectPropertyName,
                                                                                                           XFExternalObjectFieldName,
                                                                                                           GeneratorUtilities.InternalTokenList));

                    {
                        // The generated body is return XfExternalObject ??
                        // ExternalObjectFactory.XfFromInternal(this): the stored object wins, and
                        // the factory runs only when that property yields null.
                        var statement = SyntaxFactory.ReturnStatement(
                                                    SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                                        GeneratorUtilities.CreateThisOrBaseMemberAccess(XFExternalObjectPropertyName, true),
                                                        SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, GetExternalObjectFactoryExpression(Generator), SyntaxFactory.IdentifierName(XFExternalObjectFactoryCreateName))).WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.ThisExpression()))));

                        internalClass = internalClass.AddMembers(CreateIWidgetInternalObjectImpl(statement, true));
                    }

                    // For widgets, both the false-variant internal implementation and the external
                    // implementation simply return this, so no factory call is emitted.
                    if (isWidget)
                    {
                        // Create an explicit implementation of IXamWidget that exposes the native component/object.
                        internalClass = internalClass.AddMembers(CreateIWidgetInternalObjectImpl(SyntaxFactory.ReturnStatement(SyntaxFactory.ThisExpression()), false));
                        internalClass = internalClass.AddMembers(CreateIWidgetExternalObjectImpl(symbol, false, SyntaxFactory.ReturnStatement(SyntaxFactory.ThisExpression())));
                    }
                    else
                    {
                        // Widget elements hold their external object weakly, while other
                        // non-public classes get a plain internal object field that keeps a strong
                        // reference.
                        if (IsWidgetElement(symbol))
                        {
                            internalClass = internalClass.AddMembers(GeneratorUtilities.CreateSingleVariableField(GeneratorUtilities.WeakReference, ExternalObjectFieldName)
                                                                                               .WithModifiers(GeneratorUtilities.PrivateTokenList));
                            internalClass = internalClass.AddMembers(GeneratorUtilities.CreateWeakReferenceProperty(ExternalObjectPropertyName,
                                                                                                                   ExternalObjectFieldName,
                                                                                                                   GeneratorUtilities.InternalTokenList));
                        }
                        else
                        {
                            internalClass = internalClass.AddMembers(GeneratorUtilities.CreateSingleVariableField(GeneratorUtilities.Object,
                                                                                                                  ExternalObjectPropertyName)
                                                                                    .WithModifiers(GeneratorUtilities.InternalTokenList));
                        }

                        // Same coalesce pattern as the XF case, but it uses the ExternalObject
                        // member and the NativeFromInternal factory method.
                        var statement = SyntaxFactory.ReturnStatement(
                                                SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(ExternalObjectPropertyName, true),
                                                    SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, GetExternalObjectFactoryExpression(Generator), SyntaxFactory.IdentifierName(ExternalObjectFactoryCreateName))).WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.ThisExpression()))));

                        internalClass = internalClass.AddMembers(CreateIWidgetInternalObjectImpl(statement, false));
                    }

                    // The partial is wrapped by WithIfDef for this symbol and registered as an
                    // InternalPartialType in the symbol's namespace.
                    builder.AddType(GeneratorUtilities.GetNamespace(symbol),
                                    Generator.WithIfDef(symbol, internalClass),
                                    GeneratedTypeKind.InternalPartialType);
                }
            }

            // Runs for every symbol, whatever its kind and whatever the outcome of the block
            // above.
            Generator.FlattenedPropertyHelper.AddLazySetterPropertiesPartialClass(builder, symbol);


            if (symbol.TypeKind == TypeKind.Class && NeedsOnEventChangedMethods(symbol))
            {
                bool baseClassNeedsOnEventChangedMethods = false;

                INamedTypeSymbol baseSymbol = symbol.BaseType;
                // Walks up the base chain only while each base is known to the generator, and
                // stops at the first base that itself declares non-INPC events.
                while (baseSymbol != null && Generator.GetTypeInfo(baseSymbol, true) != null)
                {
                    baseClassNeedsOnEventChangedMethods = NeedsOnEventChangedMethods(baseSymbol);
                    if (baseClassNeedsOnEventChangedMethods)
                        break;
                    baseSymbol = baseSymbol.BaseType;
                }

                // Example: if A declares events and B : A also declares events, only A receives
                // OnEventChanged; B inherits it, which avoids a duplicate declaration.
                if (!baseClassNeedsOnEventChangedMethods)
                {
                    var type = SyntaxFactory.ClassDeclaration(symbol.Name)
                                            .WithModifiers(GeneratorUtilities.PartialTokenList);
                    // Sealed classes get a plain internal method, because C# rejects virtual
                    // members in a sealed class; otherwise the method is internal virtual.
                    type = type.AddMembers(SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, OnEventChangedMethodName)
                                                    .WithModifiers(symbol.IsSealed ? GeneratorUtilities.InternalTokenList : GeneratorUtilities.InternalVirtualTokenList)
                                                    .WithParameterList(GeneratorUtilities.ToParameterList("eventName", GeneratorUtilities.String))
                                                    .WithBody(SyntaxFactory.Block(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnEventChangedPartialMethodName,
                                                                                                                                      true,
                                                                                                                                      GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("eventName"))))));
                    // The partial OnEventChangedImpl is declared here without a body, so another
                    // part of the class can supply the per-class handling that OnEventChanged
                    // forwards to.
                    type = type.AddMembers(GeneratorUtilities.CreatePartialMethod(OnEventChangedPartialMethodName,
                                                                                 false)
                                                             .WithParameterList(GeneratorUtilities.ToParameterList("eventName", GeneratorUtilities.String)));

                    // Registered as MainPublicType, unlike the internal partial above.
                    builder.AddType(GeneratorUtilities.GetNamespace(symbol),
                                    Generator.WithIfDef(symbol, type),
                                    GeneratedTypeKind.MainPublicType);
                }
            }
        }

        private bool NeedsOnEventChangedMethods(INamedTypeSymbol symbol)
        {
            // GetMembers lists only members declared on this type, so inherited events are found
            // by the base-chain walk rather than here; INPC events alone do not count.
            return symbol.GetMembers().Any(m => m.Kind == SymbolKind.Event && !Generator.IsINPCEvent((IEventSymbol)m));
        }

        #endregion //CreateTypes

        #endregion //Base Overrides
    }
}
