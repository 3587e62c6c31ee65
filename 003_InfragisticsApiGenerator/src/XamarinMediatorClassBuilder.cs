/*
 * Generates, with Roslyn's SyntaxFactory, an internal partial "mediator" class that pairs a
 * Xamarin.Forms element with a native element and keeps their properties, collections and events
 * in step at run time. CreateClass is the entry point. It picks the class shape (generic or
 * sealed, root or derived from a base mediator), then sends each property through ProcessProperty,
 * which appends to shared lists: switch sections, release and create statements, collection
 * mediator fields and static constructor statements. AddOnNativePropertyChanged,
 * AddOnElementPropertyChanged, AddOnXamarinFormElementChanged and AddStaticConstructor then turn
 * those lists into method bodies. AddXfImplementationInterfaceMembers adds explicit interface
 * forwarders, and the finished class is sorted and handed to the CompilationBuilder.
 * ConvertToElementType and ConvertToNativeType supply the value conversions for each direction.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Builds one mediator class per call to CreateClass. It holds no state between calls beyond
    /// the shared _builder, so the same instance can build the mediators for many symbols in turn.
    /// </summary>
    internal class XamarinMediatorClassBuilder
    {
        /// <summary>
        /// Gives access to the Xamarin.Forms generator (Generator, XFTypeBuilder), the native
        /// generator (NativeGenerator, NativeTypeBuilder) and helpers such as
        /// GetAdapterCreateArguments. Almost every emitted name, type and conversion is resolved
        /// through it.
        /// </summary>
        private readonly XamarinRendererNativeTypeBuilder _builder;

        /// <summary>
        /// The fully qualified name Infragistics.XamarinForms.Controls.BindableBase.
        /// ProcessProperty uses it as the receiver of the static SetParentFromNativeChange and
        /// SetParentFromXfChange calls it emits for logical-child properties.
        /// </summary>
        internal static readonly NameSyntax IgBindableBaseType =
            SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("XamarinForms")), SyntaxFactory.IdentifierName("Controls")), SyntaxFactory.IdentifierName("BindableBase"));

        /// <summary>
        /// Names of the two static string-to-string tables declared on a root mediator. The static
        /// constructor fills them with entries that map a native or XF member name to the shared
        /// property name wherever the two differ. The generated PropertyChanged handlers use them
        /// to turn an incoming name into that shared name for their re-entrancy check.
        /// </summary>
        private const string NativeToInternalTableName = "NativeToInternalTable";
        private const string XfToInternalTableName = "XfToInternalTable";
        /// <summary>
        /// Name of the per-instance field that holds the shared property name currently being
        /// pushed across. Both generated PropertyChanged handlers read and write this same field,
        /// so a change echoed back from the other side for the same property is dropped.
        /// </summary>
        private const string _currentInternalPropertyChangedField = "_currentInternalPropertyChanged";


        /// <summary>
        /// Appended to the base mediator class name (for example, base info named "Chart" gives
        /// ChartMediator&lt;,&gt;) and to the generated collection mediator field, flag and factory
        /// names built in ProcessProperty.
        /// </summary>
        internal const string MediatorSuffix = "Mediator";



        /// <summary>
        /// OnElementPropertyChanged carries XF-side changes to the native element.
        /// OnElementPropertyChangedImpl is the partial hook that the generated method calls last,
        /// so hand-written code can add per-property handling.
        /// </summary>
        private const string OnElementPropertyChangedMethodName = "OnElementPropertyChanged";
        private const string OnElementPropertyChangedPartialMethodName = "OnElementPropertyChangedImpl";

        /// <summary>
        /// Method names on the external object factory. Collection mediator lambdas call them to
        /// create an IXFMediator for a native item, or to create the missing native or XF
        /// counterpart when a direct conversion yields null.
        /// </summary>
        internal const string XamarinObjectFactoryCreateMediatorMethodName = "CreateXfMediator";
        internal const string XamarinObjectFactoryCreateNativeName = "NativeFromXf";
        protected const string XamarinObjectFactoryCreateXFName = "XfFromNative";

        /// <summary>
        /// Type parameter names used when the generated mediator is not sealed. TElement is
        /// constrained to the XF element type and TNative to the native element type, so derived
        /// mediators can close them with more specific types.
        /// </summary>
        private const string TNative = "TNative";
        private const string TElement = "TElement";

        /// <summary>
        /// Root-mediator field and property names. _previousXfElement holds the outgoing element
        /// only while OnElementChanged runs, and collection removal lambdas compare item parents
        /// against it.
        /// </summary>
        private const string PreviousXFElementFieldName = "_previousXfElement";
        private const string XFElementFieldName = "_xamarinFormElement";
        internal const string XFElementPropertyName = "XamarinFormElement";
        private const string OnXFElementChangedMethodName = "OnElementChanged";

        /// <summary>
        /// Partial hook invoked near the end of the generated OnElementChanged, after the INPC
        /// wiring for the new element is done.
        /// </summary>
        private const string OnXFElementChangedPartialMethodName = "OnElementChangedImpl";
        private const string OnNativePropertyChangedMethodName = "OnNativePropertyChanged";

        /// <summary>
        /// Partial hook invoked last by the generated OnNativePropertyChanged, after the switch has
        /// pushed the native value to the XF element.
        /// </summary>
        private const string OnNativePropertyChangedPartialMethodName = "OnNativePropertyChangedImpl";

        /// <summary>
        /// Members of the IMediator and IXFMediator interfaces that a root mediator implements
        /// explicitly. SetSource is also called from the generated collection item lambdas to
        /// attach an item mediator to, or detach it from, its XF item.
        /// </summary>
        private const string IMediatorSourcePropertyName = "Source";
        internal const string IXFMediatorSetSourceMethodName = "SetSource";

        /// <summary>
        /// Stores the shared builder. No generation happens until CreateClass is called.
        /// </summary>
        internal XamarinMediatorClassBuilder(XamarinRendererNativeTypeBuilder builder)
        {
            this._builder = builder;
        }

        /// <summary>
        /// This was added so that a given code generated class can implement any interfaces that the type that it derives from might expect
        /// such as ITypeDescriptionProvider.
        /// </summary>
        /// <param name="symbols">The symbol being generated or its base types.</param>
        /// <param name="namespace">The current namespace.</param>
        /// <param name="adapterClassDefinition">The definition of the class being generated.</param>
        private void AddXfImplementationInterfaceMembers(INamedTypeSymbol[] symbols, string @namespace, ClassDefinition adapterClassDefinition)
        {
            // Handles each symbol separately. With a flattened closed-generic chain (see
            // CreateClass), that means the class itself and every generic base that was walked.
            foreach (INamedTypeSymbol itemSymbol in symbols)
            {

                // Only symbols that expose implementation members get their implementation
                // interface as a base type. Each such member is then added as an explicit
                // interface implementation on that interface.
                if (this._builder.XFTypeBuilder.GetImplementationMembers(itemSymbol).Any())
                {
                    string implInterfaceName = this._builder.XFTypeBuilder.GetImplementationInterfaceName(itemSymbol);
                    NameSyntax implInterfaceType = implInterfaceName.GetNamedType(@namespace);

                    //// add the new base interface after the class name
                    adapterClassDefinition.AddBaseType(SyntaxFactory.SimpleBaseType(implInterfaceType));

                    foreach (ISymbol memberSymbol in this._builder.XFTypeBuilder.GetImplementationMembers(itemSymbol))
                    {
                        this.AddXfImplementationInterfaceMember(adapterClassDefinition, implInterfaceName, implInterfaceType, memberSymbol);
                    }
                }
                // Android branch: adds a second set of members, those for which
                // IsAndroidShouldTreatAsOverride says the pixel treatment differs from an
                // ancestor. Each one is re-implemented against the interface of the type that
                // first declared it.
                if (this._builder.NativeGenerator is XamarinAndroidApiGenerator)
                {
                    // Keyed by the declaring type, so several overriding members that trace back
                    // to the same original type add that type's interface only once.
                    Dictionary<INamedTypeSymbol, NameSyntax> newBaseTypes = new Dictionary<INamedTypeSymbol, NameSyntax>();
                    //// On Android members being implemented from interfaces multiple times are not tolerated so determine 
                    foreach (ISymbol memberSymbol in this._builder.XFTypeBuilder.GetImplementationMembers(itemSymbol, this.IsAndroidShouldTreatAsOverride))
                    {
                        var interfaceSymbol = memberSymbol;
                        // Walks the override chain up to the member that is not itself an
                        // override. The interface name and namespace come from that member's
                        // containing type, not from itemSymbol.
                        while (interfaceSymbol.IsOverride)
                        {
                            interfaceSymbol = GeneratorUtilities.GetOverridenMember(interfaceSymbol);
                        }
                        string implInterfaceName = this._builder.XFTypeBuilder.GetImplementationInterfaceName(interfaceSymbol.ContainingType);
                        GeneratorTypeInfo implInterfaceInfo = this._builder.XFTypeBuilder.Generator.GetTypeInfo(interfaceSymbol.ContainingType);
                        NameSyntax implInterfaceType = implInterfaceName.GetNamedType(implInterfaceInfo.Namespace);

                        newBaseTypes[interfaceSymbol.ContainingType] = implInterfaceType;
                        // The member generated is still the overriding memberSymbol, so its own
                        // parameter types and pixel flags drive the conversions, while the
                        // explicit interface specifier points at the original declaring type's
                        // interface.
                        this.AddXfImplementationInterfaceMember(adapterClassDefinition, implInterfaceName, implInterfaceType, memberSymbol);
                    }
                    if (newBaseTypes.Count > 0)
                    {
                        // Ordering the base interfaces by their full text keeps the emitted base
                        // list stable from run to run, whatever order the dictionary returns.
                        foreach (var implInterfaceType in newBaseTypes.Values.OrderBy(n => n.ToFullString()))
                        {
                            //// add the new base interface after the class name
                            adapterClassDefinition.AddBaseType(SyntaxFactory.SimpleBaseType(implInterfaceType));

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Decides, for the Android filter above, whether an override must be re-implemented. It
        /// returns true only when the symbol is an overriding method, at least one ancestor in its
        /// override chain differs in any pixel flag (return value or a parameter), and the root
        /// declaration reached at the end is included by the XF generator.
        /// </summary>
        private bool IsAndroidShouldTreatAsOverride(ISymbol symbol)
        {
            if (!symbol.IsOverride)
            {
                return false;
            }
            //// For something like java.lang.Double equals interface the `var other` symbol is not an IMethodSymbol, 
            //// which is why the check is here.
            IMethodSymbol impMethod = symbol as IMethodSymbol;
            // Non-method overrides (for example a property) can never match, so they return false
            // before any flags are computed.
            if (impMethod is null)
            {
                return false;
            }
            var impPxFlags = this.GetAndroidShouldTreatAsFlags(impMethod);
            ISymbol overridenMember = symbol;
            bool sawDifferent = false;
            // The loop keeps walking after a difference is found, so overridenMember always ends
            // at the root declaration that ShouldIncludeMember checks below. Once sawDifferent is
            // set, flag comparison stops.
            while (overridenMember.IsOverride)
            {
                overridenMember = GeneratorUtilities.GetOverridenMember(overridenMember);
                // A broken chain, where no overridden member can be resolved, is treated as "not
                // an override to re-implement".
                if (overridenMember is null)
                {
                    return false;
                }
                else if(!sawDifferent)
                {
                    var ovePxFlags = this.GetAndroidShouldTreatAsFlags((IMethodSymbol)overridenMember);
                    // Both arrays have the same length because an override has the same parameter
                    // count as the method it overrides. For example, flags [true, null] against
                    // [null, null] set sawDifferent because the return-value entry differs.
                    for (int i = 0; i < impPxFlags.Length; i++)
                    {
                        if (ovePxFlags[i] != impPxFlags[i])
                        {
                            sawDifferent = true;
                        }
                    }
                }
            }
            if (!sawDifferent)
            {
                return false;
            }
            //// This is for cases like IDictionary because we want the method to be defined inside the class but not
            //// get the interface implementation added to the class's base class, otherwise, our PropertyTypeDescriptionProvider will have
            //// 2 of them.
            if (!this._builder.XFTypeBuilder.Generator.ShouldIncludeMember(overridenMember))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns one tri-state flag per slot. Index 0 is the method itself (its return value),
        /// and index i + 1 is parameter i. A two-parameter method therefore yields an array of
        /// length 3, where null means ShouldTreatAsPx gave no answer.
        /// </summary>
        private bool?[] GetAndroidShouldTreatAsFlags(IMethodSymbol method)
        {
            var result = new bool?[method.Parameters.Length + 1];
            result[0] = this._builder.XFTypeBuilder.ShouldTreatAsPx(method);
            for (int i = 0; i < method.Parameters.Length; i++)
            {
                result[i + 1] = this._builder.XFTypeBuilder.ShouldTreatAsPx(method.Parameters[i]);
            }
            return result;
        }

        /// <summary>
        /// Dispatches one implementation member by kind. Only events and methods produce code. Any
        /// other kind, such as a property, logs an error naming the member and the interface and
        /// adds nothing to the class.
        /// </summary>
        private void AddXfImplementationInterfaceMember(ClassDefinition adapterClassDefinition, string implInterfaceName, NameSyntax implInterfaceType, ISymbol memberSymbol)
        {
            switch (memberSymbol.Kind)
            {
                case SymbolKind.Event:
                    {
                        this.CreateEventItem(adapterClassDefinition, implInterfaceName, implInterfaceType, (IEventSymbol)memberSymbol);
                    }

                    break;
                case SymbolKind.Method:
                    {
                        this.CreateMethodItem(adapterClassDefinition, implInterfaceName, implInterfaceType, (IMethodSymbol)memberSymbol);
                    }

                    break;
                default:
                    {
                        this._builder.Generator.LogError(
                            memberSymbol,
                            string.Format(
                                "The API generator wants to create a member for '{1}' on the '{0}' implementation of the renderer but the logic to create the interface doesn't support it yet. The CreateTypes probably needs to be updated.",
                                implInterfaceName,
                                memberSymbol.Name));
                    }
                    break;
            }
        }

        /// <summary>
        /// Emits OnElementPropertyChanged(string), the XF-to-native push. A root mediator (no XF
        /// base info) also gets the private (sender, e) INPC handler built by
        /// CreateOnPropertyChangedMethod over XfToInternalTable. That handler applies the
        /// re-entrancy guard and then calls the string overload. All three members are registered
        /// together under one method-name entry.
        /// </summary>
        private static void AddOnElementPropertyChanged(string elemPropName, ClassDefinition adapterClassDefinition, GeneratorTypeInfo xfBaseTypeInfo,
            List< SwitchSectionSyntax > elemPropSwitchSections)
        {
            SyntaxList<MemberDeclarationSyntax> members = SyntaxFactory.List<MemberDeclarationSyntax>();

            if (xfBaseTypeInfo == null)
            {
                members = members.Add(CreateOnPropertyChangedMethod(OnElementPropertyChangedMethodName,
                    XfToInternalTableName));
            }

            // The partial Impl declaration is always emitted, even when this class has no switch
            // cases, because the method body always invokes it.
            members = members.Add(GeneratorUtilities.CreatePartialMethod(OnElementPropertyChangedPartialMethodName, false)
                .WithParameterList(GeneratorUtilities.ToParameterList("propertyName", GeneratorUtilities.String)));

            List< StatementSyntax > statements = new List< StatementSyntax >();

            // A switch is emitted only when some property has an XF-to-native setter. Each section
            // is keyed by the XF member name, as built in ProcessProperty.
            if (elemPropSwitchSections.Count > 0)
            {
                statements.Add(
                    SyntaxFactory.SwitchStatement(SyntaxFactory.IdentifierName(elemPropName))
                        .WithSections(SyntaxFactory.List(elemPropSwitchSections))
                    );

            }
            // For a derived mediator, this mediator's own switch runs first and is followed by the
            // same-named call with the flag set to false. The method is declared as an override in
            // that case, so changes to properties handled higher up still reach the base
            // mediator's cases.
            if (xfBaseTypeInfo != null)
            {
                statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnElementPropertyChangedMethodName, false, 
                   GeneratorUtilities.ToArgumentList( SyntaxFactory.IdentifierName(elemPropName))));
            }
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnElementPropertyChangedPartialMethodName, true,
                    GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(elemPropName))));

            if (xfBaseTypeInfo == null || statements.Count > 0)
            {
                // Needs to CallBaseMethodEvenIfPartialMethodDoesntExist
                MethodDeclarationSyntax md = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void,
                    OnElementPropertyChangedMethodName).WithModifiers(xfBaseTypeInfo == null ?
                        GeneratorUtilities.InternalVirtualTokenList : GeneratorUtilities.InternalOverrideTokenList)
                    .WithParameterList(GeneratorUtilities.ToParameterList(new[] {
                        GeneratorUtilities.ToParameter(elemPropName, GeneratorUtilities.String)}))
                    .WithBody(SyntaxFactory.Block(statements));

                members = members.Add(md);

                adapterClassDefinition.Methods.Add(new MemberDeclarationItem(OnElementPropertyChangedMethodName, members, null));
            }
        }

        /// <summary>
        /// Emits OnNativePropertyChanged(string), the native-to-XF push, and for a root mediator
        /// the private INPC handler over NativeToInternalTable. The layout mirrors
        /// AddOnElementPropertyChanged, except that an empty or null name is handled separately.
        /// </summary>
        private static void AddOnNativePropertyChanged(string elemPropName, ClassDefinition adapterClassDefinition, GeneratorTypeInfo xfBaseTypeInfo,
            List< SwitchSectionSyntax > nativePropSwitchSections, List< StatementSyntax > nativePropEmptyStatements)
        {
            SyntaxList<MemberDeclarationSyntax> members = SyntaxFactory.List<MemberDeclarationSyntax>();

            if (xfBaseTypeInfo == null)
            {
                members = members.Add(CreateOnPropertyChangedMethod(OnNativePropertyChangedMethodName,
                    NativeToInternalTableName));
            }

            members = members.Add(GeneratorUtilities.CreatePartialMethod(OnNativePropertyChangedPartialMethodName, false)
                .WithParameterList(GeneratorUtilities.ToParameterList("propertyName", GeneratorUtilities.String)));

            List< StatementSyntax > statements = new List< StatementSyntax >();

            // A null or empty property name runs every native-to-XF setter in
            // nativePropEmptyStatements in turn, instead of switching on the name. The generated
            // OnElementChanged relies on this when it calls OnNativePropertyChanged("") to copy
            // all native values into a newly attached element.
            if (nativePropSwitchSections.Count > 0)
            {
                statements.Add(
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.IsStringNullOrEmpty(SyntaxFactory.IdentifierName(elemPropName))
                        , SyntaxFactory.Block(nativePropEmptyStatements))
                        .WithElse(SyntaxFactory.ElseClause(SyntaxFactory.Block(
                        SyntaxFactory.SwitchStatement(SyntaxFactory.IdentifierName(elemPropName))
                        .WithSections(SyntaxFactory.List(nativePropSwitchSections)))))
                    );

            }
            // As on the element side, derived mediators run their own cases and then forward to
            // the inherited override, so base-level properties still sync.
            if (xfBaseTypeInfo != null)
            {
                statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnNativePropertyChangedMethodName, false,
                   GeneratorUtilities.ToArgumentList( SyntaxFactory.IdentifierName(elemPropName))));
            }
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnNativePropertyChangedPartialMethodName, true,
                    GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(elemPropName))));

            if (xfBaseTypeInfo == null || statements.Count > 0)
            {
                // Needs to CallBaseMethodEvenIfPartialMethodDoesntExist
                MethodDeclarationSyntax md = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void,
                    OnNativePropertyChangedMethodName).WithModifiers(xfBaseTypeInfo == null ?
                        GeneratorUtilities.InternalVirtualTokenList : GeneratorUtilities.InternalOverrideTokenList)
                    .WithParameterList(GeneratorUtilities.ToParameterList(new[] {
                        GeneratorUtilities.ToParameter(elemPropName, GeneratorUtilities.String)}))
                    .WithBody(SyntaxFactory.Block(statements));

                members = members.Add(md);

                adapterClassDefinition.Methods.Add(new MemberDeclarationItem(OnNativePropertyChangedMethodName, members, null));

            }
        }

        /// <summary>
        /// Emits the protected OnElementChanged(oldElement, newElement) that the XamarinFormElement
        /// setter calls. Statement order matters. Collection mediators for the old element are
        /// disposed first. Root mediators then rewire ConcreteObject and XfExternalObject, and root
        /// implementations call InitializeImplementation. Collection mediators are then created for
        /// the new element and refreshed, and derived mediators chain to the base. Root mediators
        /// swap INPC subscriptions and replay set properties, the Impl hook runs, and root
        /// mediators finally pull all native values.
        /// </summary>
        private static void AddOnXamarinFormElementChanged(XamarinRendererNativeTypeBuilder builder, bool isRootImpl, ClassDefinition adapterClassDefinition, GeneratorTypeInfo xfBaseTypeInfo,
            List< StatementSyntax > releaseMediatorStatements, List< StatementSyntax > createMediatorStatements, 
            List< Tuple<string, ExpressionSyntax> > collectionMediatorFieldNames, 
            string oldElementParamName, string newElementParamName, TypeSyntax elementType,
            bool hasNativeWrapper)
        {
            List< StatementSyntax > statements = new List< StatementSyntax >();

            // Release statements come first, so each existing collection mediator is disposed and
            // its field cleared before any mediator for the new element is assigned to the same
            // field.
            statements.AddRange(releaseMediatorStatements);

            if (xfBaseTypeInfo == null)
            {
                // Only clears oldElement.ConcreteObject when it still points at this mediator's
                // NativeElement, so an old element already moved to another native object is left
                // alone.
                statements.Add(
                    SyntaxFactory.IfStatement(
                        SyntaxFactory.BinaryExpression(
                        SyntaxKind.LogicalAndExpression,
                        GeneratorUtilities.EqualsNull(false,
                            SyntaxFactory.IdentifierName(oldElementParamName)),
                        SyntaxFactory.BinaryExpression(SyntaxKind.EqualsExpression, GeneratorUtilities.CreateSimpleMemberAccess( SyntaxFactory.IdentifierName(oldElementParamName), "ConcreteObject"), GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"))
                        ),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, GeneratorUtilities.CreateSimpleMemberAccess( SyntaxFactory.IdentifierName(oldElementParamName), "ConcreteObject"), GeneratorUtilities.Null))));

                statements.Add(
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.EqualsNull(false,
                            SyntaxFactory.IdentifierName(newElementParamName)),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, GeneratorUtilities.CreateSimpleMemberAccess( SyntaxFactory.IdentifierName(newElementParamName), "ConcreteObject"), GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement")))));
                // With a non-suppressed native wrapper, XfExternalObject sits on
                // NativeElement.Implementation. Otherwise it sits directly on NativeElement.
                // Either way it is set to newElement, which is null when the element is detached.
                MemberAccessExpressionSyntax mediatorAccess;
                if (hasNativeWrapper)
                {
                    mediatorAccess = GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), "Implementation"), "XfExternalObject");
                }
                else
                {
                    mediatorAccess = GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), "XfExternalObject");
                }
                statements.Add(
                    SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, mediatorAccess, SyntaxFactory.IdentifierName(newElementParamName)))
                    );
            }
            //// This only occurs on the root implementation since it is a new instance being handed to
            //// us and we need to make it aware of us. For a normal derived implementation, it's just
            //// a property that is changing to another object that we will have already have supplied the
            //// instance and initialized ourselves with.
            if (isRootImpl)
            {
                statements.Add(
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.EqualsNull(false,
                            SyntaxFactory.IdentifierName(oldElementParamName)),
                        GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("InitializeImplementation",
                            SyntaxFactory.IdentifierName(oldElementParamName), GeneratorUtilities.Null)))
                       );
                statements.Add(
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.EqualsNull(false,
                            SyntaxFactory.IdentifierName(newElementParamName)),
                        GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("InitializeImplementation",
                            SyntaxFactory.IdentifierName(newElementParamName), SyntaxFactory.ThisExpression())))
                       );

            }
            // The creation statements from ProcessProperty are wrapped in one null check, so
            // detaching (newElement null) disposes the collection mediators without creating new
            // ones.
            if (createMediatorStatements.Count > 0)
            {
                statements.Add(

                    SyntaxFactory.IfStatement(
                    GeneratorUtilities.EqualsNull(false,
                        SyntaxFactory.IdentifierName(newElementParamName)),
                        SyntaxFactory.Block(createMediatorStatements))
                    );
            }
             
            // Builds a block that runs when newElement is non-null. It copies each collection
            // mediator field into a local med0, med1, …, passes them all by ref to the partial
            // UpdateFromSource hook, and then calls UpdateFromSource() on every local that is
            // still non-null.
            if(collectionMediatorFieldNames.Count > 0)
            {
                List<StatementSyntax> updateMemStmts = new List<StatementSyntax>();
                QualifiedNameSyntax mediatorType = SyntaxFactory.QualifiedName( builder.Generator.CompilerServicesNamespace, SyntaxFactory.IdentifierName("ICollectionMediator"));
                var updateParams = new List<ParameterSyntax>();
                var paramSeps = new List<SyntaxToken>();
                var updateArgs = new List<ArgumentSyntax>();
                var argSeps = new List<SyntaxToken>();
                var updateBody = new List<StatementSyntax>();
                // Sorting by field name keeps parameter order stable and puts fields that share a
                // conditional-compilation constant next to each other. For example, _aMediator (no
                // constant) followed by _bMediator and _cMediator (both X) gives one #if X run
                // around b and c, closed after the loop.
                var updateFieldNames = collectionMediatorFieldNames.OrderBy(s => s.Item1).ToArray();
                ExpressionSyntax lastIfdef = null;
                var commaToken = SyntaxFactory.Token(SyntaxKind.CommaToken);
                var endIfDirective = GeneratorUtilities.CreateEndIfDirective();
                for ( int i = 0; i < updateFieldNames.Length; i++)
                {
                    var ifdef = updateFieldNames[i].Item2;
                    // When the constant changes away from a previous non-null one, #endif trivia
                    // is added to every list that carries the previous run before the next item
                    // starts a new run.
                    if (!GeneratorUtilities.AreEquivalent(ifdef, lastIfdef) && lastIfdef is not null)
                    {
                        GeneratorUtilities.AddEndIf(argSeps);
                        GeneratorUtilities.AddEndIf(paramSeps);
                        GeneratorUtilities.AddEndIf(updateMemStmts);
                        GeneratorUtilities.AddEndIf(updateBody);
                    }
                    // The ref parameter name is the field name without its first character, so
                    // _itemsMediator becomes itemsMediator. Commas are added only between items,
                    // giving n - 1 separators for n items.
                    updateParams.Add(GeneratorUtilities.ToParameter(updateFieldNames[i].Item1.Substring(1), mediatorType).WithModifiers(GeneratorUtilities.RefTokenList));
                    var refName = "med" + i;
                    updateArgs.Add(SyntaxFactory.Argument(SyntaxFactory.IdentifierName(refName)).WithRefOrOutKeyword(GeneratorUtilities.RefToken));
                    if (i < updateFieldNames.Length - 1)
                    {
                        argSeps.Add(commaToken);
                        paramSeps.Add(commaToken);
                    }
                    //// These are created to avoid changing semantics and maybe having to go back to distinguishing reference object
                    //// from lifetime management of these things.
                    updateMemStmts.Add(GeneratorUtilities.CreateSingleVariableLocal(mediatorType, refName, GeneratorUtilities.CreateThisOrBaseMemberAccess(updateFieldNames[i].Item1)));
                    updateBody.Add(SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(refName)), 
                        GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("UpdateFromSource", SyntaxFactory.IdentifierName(refName)))));
                    // An #if is opened only when the constant differs from the previous item's and
                    // is non-null. Consecutive items with the same constant share the one
                    // directive opened by the first of them.
                    if (!GeneratorUtilities.AreEquivalent(ifdef, lastIfdef) && ifdef is not null)
                    {
                        GeneratorUtilities.AddIf(updateArgs, ifdef);
                        GeneratorUtilities.AddIf(updateParams, ifdef);
                        GeneratorUtilities.AddIf(updateMemStmts, ifdef);
                        GeneratorUtilities.AddIf(updateBody, ifdef);
                    }
                    lastIfdef = ifdef;
                }
                // Closes the final run when the last sorted field had a constant. Otherwise the
                // emitted code would be left with an unterminated #if.
                if (lastIfdef is not null)
                {
                    GeneratorUtilities.AddEndIf(updateArgs);
                    GeneratorUtilities.AddEndIf(updateParams);
                    GeneratorUtilities.AddEndIf(updateMemStmts);
                    GeneratorUtilities.AddEndIf(updateBody);
                }
                // Declares the partial UpdateFromSource with one ref ICollectionMediator parameter
                // per field, in the same sorted order and with the same directive trivia as the
                // arguments below.
                adapterClassDefinition.Methods.Add(new MemberDeclarationItem("UpdateFromSource", GeneratorUtilities.CreatePartialMethod("UpdateFromSource", false).WithParameterList(
                    SyntaxFactory.ParameterList(SyntaxFactory.SeparatedList(updateParams, paramSeps)))));
                // The locals are declared first, then the hook call, then the per-local updates,
                // so the hook sees the freshly created mediators and any replacement it makes
                // through ref is what gets updated.
                updateMemStmts.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("UpdateFromSource", true, SyntaxFactory.ArgumentList(SyntaxFactory.SeparatedList(updateArgs, argSeps))));
                updateMemStmts.AddRange(updateBody);
                statements.Add(

                    SyntaxFactory.IfStatement(
                    GeneratorUtilities.EqualsNull(false,
                        SyntaxFactory.IdentifierName(newElementParamName)),
                        SyntaxFactory.Block(updateMemStmts))
                    );
            }

            // Derived mediators chain to the base OnElementChanged only after their own collection
            // mediators are released, created and updated. The root-level wiring below therefore
            // lives only in the base.
            if (xfBaseTypeInfo != null)
            {
                statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnXFElementChangedMethodName, false,
                   GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] { SyntaxFactory.IdentifierName(oldElementParamName),
                       SyntaxFactory.IdentifierName(newElementParamName) })));
            }

            if (xfBaseTypeInfo == null)
            {
                // Unsubscribes from the old element's PropertyChanged. The "is" test doubles as a
                // null check because a null reference never matches.
                statements.Add(SyntaxFactory.IfStatement(
                    SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression,
                    SyntaxFactory.IdentifierName(oldElementParamName),
                    GeneratorUtilities.INotifyPropertyChangedInterface), HookINPCEvent(false, SyntaxFactory.IdentifierName(oldElementParamName), SyntaxFactory.IdentifierName(OnElementPropertyChangedMethodName))));

                // The native element's PropertyChanged is unhooked only when an old element
                // existed. Paired with the hook below, which needs a non-null new element, native
                // notifications are observed only while an XF element is attached.
                statements.Add(SyntaxFactory.IfStatement(
                    SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,
                        GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(oldElementParamName)),
                        SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression, GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), GeneratorUtilities.INotifyPropertyChangedInterface)),
                        HookINPCEvent(false, GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), SyntaxFactory.IdentifierName(OnNativePropertyChangedMethodName))));

                // Copies the names from GetPropertiesWithValues(newElement) into a new
                // List<string> and calls OnElementPropertyChanged(name) for each one. Values the
                // new element already holds are pushed to native directly, without passing through
                // the INPC guard.
                statements.Add(
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(newElementParamName)),
                        SyntaxFactory.Block(
                            GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "props",
                            SyntaxFactory.ObjectCreationExpression(
                                SyntaxFactory.QualifiedName(
                                    SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("Collections")),
                                        SyntaxFactory.IdentifierName("Generic")),
                                    SyntaxFactory.GenericName(SyntaxFactory.Identifier("List"))
                                        .WithTypeArgumentList(SyntaxFactory.TypeArgumentList(SyntaxFactory.SingletonSeparatedList<TypeSyntax>(GeneratorUtilities.String)))).WithArgumentList(GeneratorUtilities.
                                        ToArgumentList(GeneratorUtilities.CreateMethodInvocation("GetPropertiesWithValues",
                                            SyntaxFactory.IdentifierName(newElementParamName)))))),
                            SyntaxFactory.ForEachStatement(GeneratorUtilities.Var, "prop", SyntaxFactory.IdentifierName("props"),
                                GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation(OnElementPropertyChangedMethodName,
                                    SyntaxFactory.ThisExpression(), SyntaxFactory.IdentifierName("prop")))))));

                statements.Add(SyntaxFactory.IfStatement(
                    SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression,
                    SyntaxFactory.IdentifierName(newElementParamName), GeneratorUtilities.INotifyPropertyChangedInterface), 
                    HookINPCEvent(true, SyntaxFactory.IdentifierName(newElementParamName), SyntaxFactory.IdentifierName(OnElementPropertyChangedMethodName))));

                statements.Add(SyntaxFactory.IfStatement(
                    SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,
                        GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(newElementParamName)),
                        SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression, GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), GeneratorUtilities.INotifyPropertyChangedInterface)),
                        HookINPCEvent(true, GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), SyntaxFactory.IdentifierName(OnNativePropertyChangedMethodName))));
                
            }

            // The Impl hook runs after INPC wiring and value replay but before the final native
            // pull. Partial code therefore sees an element that is already connected.
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnXFElementChangedPartialMethodName, true,
                    GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] { SyntaxFactory.IdentifierName(oldElementParamName), SyntaxFactory.IdentifierName(newElementParamName) })));

            if (xfBaseTypeInfo == null)
            {
                // Runs last on a root mediator: the empty name makes the generated native handler
                // run every native-to-XF setter. Because the XF replay above ran first, properties
                // the new element had set were already sent to native before native values flow
                // back.
                statements.Add(SyntaxFactory.IfStatement(
                    GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(newElementParamName)),
                     GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnNativePropertyChangedMethodName, true,
                    GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateLiteralExpression("")))));
            }

            // Needs to CallBaseMethodEvenIfPartialMethodDoesntExist
            MethodDeclarationSyntax m = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void,
                OnXFElementChangedMethodName).WithModifiers(xfBaseTypeInfo == null ? GeneratorUtilities.ProtectedVirtualTokenList : GeneratorUtilities.ProtectedOverrideTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(new[] {
                    GeneratorUtilities.ToParameter(oldElementParamName, elementType),
                    GeneratorUtilities.ToParameter(newElementParamName,elementType)}))
                .WithBody(SyntaxFactory.Block(statements));

            adapterClassDefinition.Methods.Add(new MemberDeclarationItem(OnXFElementChangedMethodName, m, null));

            // Declares the partial OnElementChangedImpl with the same parameter names and types as
            // OnElementChanged, so the invocation emitted above binds to it.
            adapterClassDefinition.Methods.Add(new MemberDeclarationItem(OnXFElementChangedPartialMethodName,
                GeneratorUtilities.CreatePartialMethod(OnXFElementChangedPartialMethodName, false)
                .WithParameterList(GeneratorUtilities.ToParameterList(new[] {
                    GeneratorUtilities.ToParameter(oldElementParamName, elementType),
                    GeneratorUtilities.ToParameter(newElementParamName,elementType)}))));
        }

        /// <summary>
        /// Emits the static constructor. A root mediator appends calls to Init on the
        /// assembly-unique XfRendererExternalObjectRegistration class and to the partial
        /// OnStaticInit. Because CreateClass calls this after all properties are processed, those
        /// calls run after the table Add statements already in the list. If the list ends up empty
        /// (a derived mediator with no renamed properties), no static constructor is emitted.
        /// </summary>
        internal static void AddStaticConstructor(string className, ClassDefinition classDefinition, GeneratorTypeInfo baseTypeInfo, List< StatementSyntax > staticCtorStatements, TypeBuilderBase builder)
        {
            if (baseTypeInfo == null)
            {
                staticCtorStatements.Add(GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("Init",
                    AttributeUtilities.GetUniqueAssemblyClassName(builder.Generator.Compilation.Assembly, "XfRendererExternalObjectRegistration").GetNamedType( builder.DefaultNamespace))));
                staticCtorStatements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateInvocationExpression(SyntaxFactory.IdentifierName("OnStaticInit"))));
                classDefinition.Methods.Add(new MemberDeclarationItem("OnStaticInit", GeneratorUtilities.CreatePartialMethod("OnStaticInit", true)));
            }
            if (staticCtorStatements.Count > 0)
            {
                ConstructorDeclarationSyntax cd = SyntaxFactory.ConstructorDeclaration(className)
                    .WithModifiers(GeneratorUtilities.StaticTokenList)
                    .WithBody(SyntaxFactory.Block(staticCtorStatements));
                classDefinition.Constructors.Add(new MemberDeclarationItem("Static", cd));
            }
        }

        /// <summary>
        /// Emits an internal constructor taking the native instance. The root assigns it to the
        /// readonly NativeElement field, which only a constructor may do. A derived mediator leaves
        /// its body empty and forwards the argument through : base(native).
        /// </summary>
        private static ConstructorDeclarationSyntax CreateConstructor(string adapterClassName, GeneratorTypeInfo xfBaseTypeInfo, TypeSyntax nativeType)
        {
            string nativeParamName =  "native" ;

            BlockSyntax ctorBody = SyntaxFactory.Block();
            if ( xfBaseTypeInfo == null)
            {
                ctorBody = ctorBody.AddStatements(SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), SyntaxFactory.IdentifierName(nativeParamName))));

            }
            ConstructorDeclarationSyntax ctor = SyntaxFactory.ConstructorDeclaration(adapterClassName)
                .WithModifiers(GeneratorUtilities.InternalTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(nativeParamName, nativeType))
                .WithBody(ctorBody);

            if( xfBaseTypeInfo != null)
            {
                ctor = ctor.WithInitializer(SyntaxFactory.ConstructorInitializer(SyntaxKind.BaseConstructorInitializer, 
                    GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(nativeParamName))));
            }

            return ctor;
        }

        /// <summary>
        /// Builds an expression that turns a native-side value into its XF-side form. If both
        /// generators render the type identically, the value passes through unchanged. Otherwise,
        /// reference types go through GetOrCreateXf when the XF builder owns a mediator for the
        /// type, or through FromNativeToXfObject when it does not, and enums get a plain cast. Any
        /// other type goes through the native ConvertToType and then the XF ConvertFromType. On
        /// Android, a method (its return value) or a parameter flagged as pixels is then wrapped in
        /// FromPixelUnits.
        /// </summary>
        private ExpressionSyntax ConvertToElementType(ITypeSymbol propertyType, ExpressionSyntax newValueExpression, ISymbol relatedSymbol)
        {
            TypeSyntax elementPropertyType = this._builder.Generator.QualifiedRenameVisitor.Visit(propertyType);
            TypeSyntax nativePropertyType = this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(propertyType);

            if (!elementPropertyType.IsEquivalentTo(nativePropertyType))
            {
                GeneratorTypeInfo elemTypeInfo = this._builder.Generator.GetTypeInfo(propertyType);
                // Conversion kinds are recognised by comparing ConvertToInternal with the first
                // item of the generator's ReferenceConversion and EnumConversion tuples. A null
                // elemTypeInfo falls through to the two-step conversion.
                if(null != elemTypeInfo && elemTypeInfo.ConvertToInternal == this._builder.Generator.ReferenceConversion.Item1)
                {
                    if (this._builder.XFTypeBuilder.OwnsMediator(propertyType as INamedTypeSymbol))
                    {
                        newValueExpression = SyntaxFactory.CastExpression(elementPropertyType, SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                            PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator), SyntaxFactory.IdentifierName("GetOrCreateXf")))
                        .WithArgumentList(newValueExpression.ToArgumentList()));

                    }
                    else
                    {
                        newValueExpression = SyntaxFactory.CastExpression(elementPropertyType,
                            this._builder.Generator.InvokeWidgetUtilitiesMethod("FromNativeToXfObject").WithArgumentList(newValueExpression.ToArgumentList()));
                    }
                }
                else if (null != elemTypeInfo && elemTypeInfo.ConvertToInternal == this._builder.Generator.EnumConversion.Item1)
                {
                    newValueExpression = SyntaxFactory.CastExpression(elementPropertyType, newValueExpression);
                }
                else
                {
                    //// The XF to native conversions are where "Dip" doesn't exist since that is creates the internal representation
                    //// of the size value XF doesn't understand, in this case for the native to XF conversion we still need to run 
                    //// the internal representation through the conversion to convert it from what the native sees as it's type and
                    //// what XF/Xamarin sees as it's type.

                    //// For PXs, whether converting to/from native or XF, the XF type is exactly equivalent so we don't need to convert from one to the other.
                    newValueExpression = this._builder.NativeGenerator.ConvertToType(propertyType, newValueExpression);
                    newValueExpression = this._builder.Generator.ConvertFromType(propertyType, newValueExpression);
                }
            }

            // Property symbols are not handled here. ProcessProperty applies the pixel wrapping
            // for unsplit properties itself, after calling this method, so doing it here as well
            // would convert twice.
            if (relatedSymbol is IMethodSymbol || relatedSymbol is IParameterSymbol)
            {
                if (this._builder.NativeGenerator is XamarinAndroidApiGenerator)
                {
                    // This is all for Dips that are set on property values such as Spacing which is an int in Java but a double in XF
                    if (this._builder.XFTypeBuilder.ShouldTreatAsPx(relatedSymbol) == true)
                    {
                        newValueExpression = GeneratorUtilities.CreateMethodInvocation("FromPixelUnits", XamarinFormsTypeBuilder.PlatformAPIConverterType, new ExpressionSyntax[] { newValueExpression });
                    }
                }
            }
            return newValueExpression;
        }

        /// <summary>
        /// The mirror of ConvertToElementType for XF-to-native values. Reference types always use
        /// FromXfToNativeObject (there is no owned-mediator branch), enums are cast, and any other
        /// type goes through the XF ConvertToType and then the native ConvertFromType. Only
        /// parameters get the Android ToPixelUnits wrap, because method return values flow the
        /// other way.
        /// </summary>
        private ExpressionSyntax ConvertToNativeType(ITypeSymbol propertyType, ExpressionSyntax newValueExpression, ISymbol relatedSymbol)
        {
            TypeSyntax elementPropertyType = this._builder.Generator.QualifiedRenameVisitor.Visit(propertyType);
            TypeSyntax nativePropertyType = this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(propertyType);


            if (!elementPropertyType.IsEquivalentTo(nativePropertyType))
            {
                GeneratorTypeInfo elemTypeInfo = this._builder.Generator.GetTypeInfo(propertyType);
                if (null != elemTypeInfo && elemTypeInfo.ConvertToInternal == this._builder.Generator.ReferenceConversion.Item1)
                {
                    newValueExpression = SyntaxFactory.CastExpression(nativePropertyType,
                        this._builder.Generator.InvokeWidgetUtilitiesMethod("FromXfToNativeObject").WithArgumentList(newValueExpression.ToArgumentList()));
                }
                else if (null != elemTypeInfo && elemTypeInfo.ConvertToInternal == this._builder.Generator.EnumConversion.Item1)
                {
                    newValueExpression = SyntaxFactory.CastExpression(nativePropertyType, newValueExpression);
                }
                else
                {
                    //// For PXs, whether converting to/from native or XF, the XF type is exactly equivalent so we don't need to convert from one to the other.
                    newValueExpression = this._builder.Generator.ConvertToType(propertyType, newValueExpression);
                    newValueExpression = this._builder.NativeGenerator.ConvertFromType(propertyType, newValueExpression);
                }
            }
            if (relatedSymbol is IParameterSymbol)
            {
                if (this._builder.NativeGenerator is XamarinAndroidApiGenerator)
                {
                    // This is all for Dips that are set on property values such as Spacing which is an int in Java but a double in XF
                    if (this._builder.XFTypeBuilder.ShouldTreatAsPx(relatedSymbol) == true)
                    {
                        newValueExpression = GeneratorUtilities.CreateMethodInvocation("ToPixelUnits", XamarinFormsTypeBuilder.PlatformAPIConverterType, new ExpressionSyntax[] { newValueExpression });
                    }
                }
            }
            return newValueExpression;
        }

        /// <summary>
        /// Entry point that generates one mediator class for symbol and adds it to builder under
        /// targetNamespace. xfElement and nativeElement are the concrete types used for the
        /// constraints or, when the type is sealed, directly. adapterClassName names the class and
        /// its constructors.
        /// </summary>
        internal void CreateClass(CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace, TypeSyntax xfElement,
            TypeSyntax nativeElement, string targetNamespace, string adapterClassName)
        {
            // isRootImpl is true only when the symbol is its own root implementation.
            // OnElementChanged then also calls InitializeImplementation on the old and new
            // elements.
            bool isRootImpl = this._builder.XFTypeBuilder.GetRootImplementationSymbol(symbol) == symbol;
            bool sealType = this._builder.ShouldSealGeneratedType(symbol);
            // A sealed mediator has no TElement/TNative parameters. The symbol's own type
            // parameters are placed first, so an unsealed Foo<T> yields FooMediator-style
            // parameters <T, TElement, TNative>.
            string[] genericTypeArgs = sealType ? new string[0] : new[] { TElement, TNative };
            if (symbol.TypeArguments.Length > 0)
            {
                 genericTypeArgs = symbol.TypeArguments.Select(p => p.Name).Concat(genericTypeArgs).ToArray();
            }

            //// saying that the class is partial  allows us to edit it so that we can implement what we need
            ClassDeclarationSyntax adapterClass = SyntaxFactory.ClassDeclaration(adapterClassName)
                .WithModifiers(GeneratorUtilities.InternalPartialTokenList);

            //// Check to see if we need to make it a generic type
            if (genericTypeArgs.Length != 0)
            {
                adapterClass = adapterClass.WithTypeParameterList(GeneratorUtilities.ToTypeParameterList(genericTypeArgs));
            }
            if (!sealType)
            {
                //// here we set a reference constraints on the generic types that we created
                adapterClass = adapterClass.WithConstraintClauses(SyntaxFactory.List(new[] {
                    SyntaxFactory.TypeParameterConstraintClause(SyntaxFactory.IdentifierName(TElement)).WithConstraints(
                        SyntaxFactory.SingletonSeparatedList<TypeParameterConstraintSyntax>
                                           (SyntaxFactory.TypeConstraint(xfElement)))
                        , SyntaxFactory.TypeParameterConstraintClause(SyntaxFactory.IdentifierName(TNative)).WithConstraints(
                            SyntaxFactory.SingletonSeparatedList<TypeParameterConstraintSyntax>(
                                SyntaxFactory.TypeConstraint(nativeElement))) }));
            }

            ClassDefinition adapterClassDefinition = new ClassDefinition(adapterClass);

            GeneratorTypeInfo info = this._builder.NativeTypeBuilder.Generator.GetTypeInfo(symbol);
            // Decides where XfExternalObject lives in the generated OnElementChanged: on
            // NativeElement.Implementation when a non-suppressed native wrapper exists, on
            // NativeElement otherwise.
            bool hasNativeWrapper = info is not null && !info.IsSuppressed;

            GeneratorTypeInfo xfBaseTypeInfo = this._builder.Generator.GetBaseTypeInfo(symbol);
            INamedTypeSymbol[] symbols = new INamedTypeSymbol[] { symbol };

            // A closed generic class deriving from a generic base is generated as a root mediator.
            // Every generic base that has type info is collected into symbols, so their members
            // and implementation interfaces are processed here instead of through a base mediator.
            if (xfBaseTypeInfo != null && symbol.BaseType.IsGenericType && !symbol.IsGenericType)
            {
                var genericParts = new List<INamedTypeSymbol>();
                var baseSymbol = symbol.BaseType;
                genericParts.Add(symbol);
                while (baseSymbol != null && baseSymbol.IsGenericType && this._builder.Generator.GetTypeInfo(baseSymbol, true) != null)
                {
                    genericParts.Add(baseSymbol);
                    baseSymbol = baseSymbol.BaseType;
                }

                // The walk stops at the first non-generic or untracked base. If that base still
                // has type info, an error is logged because its mediator would not be inherited,
                // but generation continues as a root.
                if (baseSymbol != null && this._builder.Generator.GetTypeInfo(baseSymbol, true) != null)
                {
                    this._builder.Generator.LogError(symbol, "The API Generator doesn't support a derived closed generic type that derives from a generic that itself ultimately derives from a non-generic type for which we generate a wrapper");
                }
                xfBaseTypeInfo = null;
                symbols = genericParts.ToArray();
            }

            

            // The types used for member signatures: the concrete element types when sealed, the
            // type parameters otherwise.
            TypeSyntax xfType = sealType ? xfElement : SyntaxFactory.IdentifierName(TElement);
            TypeSyntax nativeType = sealType ? nativeElement : SyntaxFactory.IdentifierName(TNative);

            // Only a root mediator declares NativeElement, the XF element field and property, the
            // interface implementations and the name tables. A derived mediator instead inherits
            // BaseNameMediator<xfType, nativeType> from the base type's target namespace.
            if (xfBaseTypeInfo == null )
            {
                CreateRootMediatorMembers(adapterClassDefinition, xfType, nativeType);
            }
            else
            {
                string baseClassName = xfBaseTypeInfo.Name + MediatorSuffix;
                string baseClassNamespace = this._builder.Generator.AttributeInfo.GetTargetNamespaceResolved(symbol.BaseType);
                NameSyntax baseType = SyntaxFactory.GenericName(baseClassName).
                    WithTypeArgumentList(SyntaxFactory.TypeArgumentList(SyntaxFactory.SeparatedList(new[] { xfType, nativeType }))).
                    GetNamedType(baseClassNamespace);
                //// add the new base interface after the class name
                adapterClassDefinition.AddBaseType(SyntaxFactory.SimpleBaseType(baseType));
            }

            
            //// create appropriate constructors
            adapterClassDefinition.Constructors.Add(new MemberDeclarationItem(adapterClassName, CreateConstructor(adapterClassName, xfBaseTypeInfo ,nativeType)));

            // Accumulators shared by every ProcessProperty call. They are turned into method
            // bodies only after the loop, so a property's contribution lands in the right switch,
            // release, create or static-constructor list whatever its position.
            List< StatementSyntax > releaseMediatorStatements = new List< StatementSyntax >();
            List< StatementSyntax > createMediatorStatements = new List< StatementSyntax >();
            List<Tuple<string, ExpressionSyntax>> collectionMediatorFieldNames = new List<Tuple<string, ExpressionSyntax>>();
            List< StatementSyntax > staticCtorStatements = new List< StatementSyntax >();
            List< SwitchSectionSyntax > nativePropSwitchSections = new List< SwitchSectionSyntax >();
            List< StatementSyntax > nativePropEmptyStatements = new List< StatementSyntax >();
            List< SwitchSectionSyntax > elemPropSwitchSections = new List< SwitchSectionSyntax>();

            //// Add all the properties that we can change
            foreach (var symbolMember in symbols.SelectMany(s => s.GetMembers()).OrderBy(m => m.Name))
            {
                switch (symbolMember.Kind)
                {
                    case SymbolKind.Property:
                        {
                            IPropertySymbol propertySymbol = (IPropertySymbol)symbolMember;

                            // Properties that fail this check are still passed to ProcessProperty
                            // (unsplit case), because collection properties may still need their
                            // mediator factory method.
                            bool isProcessed = this.ShouldProcessPropertyChanged(symbolMember);

                            ImmutableArray<SplitPropertyItem> split = this._builder.NativeGenerator.GetSplitPropertyInfo(propertySymbol);
                            var namespaceParam = @namespace;

                            string changedNativeMemberName;
                            string changedXfMemberName;
                            // An empty or null ifdef means no conditional compilation. Otherwise
                            // the identifier is used as the #if condition for everything generated
                            // for the property.
                            string idef = this._builder.Generator.GetIfDef(symbolMember);
                            ExpressionSyntax compilationConstant = string.IsNullOrEmpty(idef) ? null : SyntaxFactory.IdentifierName(idef);
                            // A property split into several native properties is synced only when
                            // the XF side is split too. Each native piece that has sync info is
                            // paired with the XF piece that has the matching suffix and the same
                            // associated property.
                            if (!split.IsEmpty)
                            {
                                if (isProcessed)
                                {
                                    ImmutableArray<SplitPropertyItem> splitXf = this._builder.Generator.GetSplitPropertyInfo(propertySymbol);
                                    if (splitXf.IsEmpty)
                                    {
                                        this._builder.Generator.LogWarning(propertySymbol, "There are split properties defined for the native property but not for the xamarin forms properties so I'm not sure how to sync them. Skipping:" + symbolMember.Name);

                                    }
                                    else
                                    {
                                        foreach (var splitPropertyItem in split)
                                        {
                                            if (splitPropertyItem.Info.XfMediatorSyncInfo is not null)
                                            {
                                                var xfInfo = splitXf.FirstOrDefault(x => x.Info.PropertyNameSuffix == splitPropertyItem.Info.XfMediatorSyncInfo.XamarinFormPropertySuffix &&
                                                    EqualityComparer<ISymbol>.Default.Equals(x.AssociatedProperty, splitPropertyItem.AssociatedProperty));
                                                if (xfInfo is null)
                                                {
                                                    this._builder.Generator.LogError(propertySymbol, string.Format("A split property '{0}' is supposed to sync with the Xamarin Forms property with a suffix of '{1}' but that item could not be found.", splitPropertyItem.Name, splitPropertyItem.Info.XfMediatorSyncInfo.XamarinFormPropertySuffix));
                                                }
                                                else
                                                {
                                                    changedNativeMemberName = splitPropertyItem.Name;
                                                    changedXfMemberName = xfInfo.Name;
                                                    
                                                    // When both the property and the XF split piece have
                                                    // constants, they are combined with && (PROP &&
                                                    // PIECE). Otherwise whichever one exists is used.
                                                    var splitIdef= compilationConstant;
                                                    if (xfInfo.Info.CompilationConstant is not null)
                                                    {
                                                        splitIdef = splitIdef == null ? xfInfo.Info.CompilationConstant : SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression, compilationConstant, xfInfo.Info.CompilationConstant);
                                                    }
                                                    ProcessProperty(propertySymbol, isProcessed, splitPropertyItem,
                                                        changedNativeMemberName,
                                                        changedXfMemberName, adapterClassDefinition, xfElement, "newElement",
                                                        namespaceParam, releaseMediatorStatements, createMediatorStatements, collectionMediatorFieldNames,
                                                        nativePropSwitchSections, nativePropEmptyStatements, elemPropSwitchSections, staticCtorStatements, splitIdef);

                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // An unsplit property uses the member names each generator
                                // assigns. These may differ from the symbol's name, and
                                // ProcessProperty records any difference in the name tables.
                                changedNativeMemberName = this._builder.NativeGenerator.GetMemberName(propertySymbol).Identifier.ValueText;
                                changedXfMemberName = this._builder.Generator.GetMemberName(propertySymbol).Identifier.ValueText;
                                ProcessProperty(propertySymbol, isProcessed, null, changedNativeMemberName,
                                    changedXfMemberName, adapterClassDefinition, xfElement, "newElement",
                                    namespaceParam, releaseMediatorStatements, createMediatorStatements, collectionMediatorFieldNames, 
                                    nativePropSwitchSections, nativePropEmptyStatements, elemPropSwitchSections, staticCtorStatements, compilationConstant);

                            }
                        }

                        break;
                }
            }
            // Built only after all properties are processed, so the switch sections and empty-name
            // statements are complete.
            AddOnNativePropertyChanged("propertyName", adapterClassDefinition, xfBaseTypeInfo, nativePropSwitchSections, nativePropEmptyStatements);
            AddOnElementPropertyChanged("propertyName",adapterClassDefinition, xfBaseTypeInfo, elemPropSwitchSections);

            //// add event handler - we do hook up all events as they are async and handled by the impl classes
            AddOnXamarinFormElementChanged(this._builder, isRootImpl, adapterClassDefinition, xfBaseTypeInfo, releaseMediatorStatements, createMediatorStatements, collectionMediatorFieldNames, "oldElement", "newElement",  xfType, hasNativeWrapper);

            // Called last among the builders so Init and OnStaticInit are appended after every
            // table Add statement.
            AddStaticConstructor(adapterClassName, adapterClassDefinition, xfBaseTypeInfo, staticCtorStatements, this._builder);

            //// NOTE: For derived types which handle INotifyPropertyChanged we need to handle it on the native side when creating the native instance.

            //// Impl Interface implementation

            this.AddXfImplementationInterfaceMembers(symbols, @namespace, adapterClassDefinition);

            // Sorting with the generator's comparer makes member order independent of the order in
            // which the builders above added them.
            adapterClassDefinition.SortMembers(this._builder.Generator.MemberItemComparer);

            //// to make it easier to reference the class in the code above we create the class object at the end
            builder.AddType(targetNamespace, this._builder.Generator.WithIfDef(symbol,adapterClassDefinition.CreateType(true)), GeneratedTypeKind.MainPublicType);
        }

        /// <summary>
        /// Generates an explicit implementation of one interface event that forwards a native
        /// element event to XF handlers. It adds a private backing delegate field, a private
        /// handler named OnNativeElement_ plus the native event name, the OnBefore/OnAfter partial
        /// hooks and the event declaration. The event accessors come from CreateEventAccessors
        /// against NativeElement, using the handler as the native sink.
        /// </summary>
        private void CreateEventItem(ClassDefinition adapterClassDefinition, string implInterfaceName, NameSyntax implInterfaceType,
            IEventSymbol eventSymbol)
        {
            var xfType = this._builder.Generator.QualifiedRenameVisitor.Visit(eventSymbol.Type);

            // Names come from the actual member symbol, while the event type comes from the
            // declared symbol, so XF and native names can differ, as in mediatorEventName versus
            // nativeEventName.
            var actualEventSymbol = ApiGenerator.GetActualMemberSymbol(eventSymbol);
            string mediatorEventName = this._builder.Generator.GetMemberName(actualEventSymbol).Identifier.ValueText;
            string nativeEventName = this._builder.NativeGenerator.GetMemberName(actualEventSymbol).Identifier.ValueText;

            SyntaxList<MemberDeclarationSyntax> members = SyntaxFactory.List<MemberDeclarationSyntax>();

            string fieldName = "_" + mediatorEventName.ToFirstCharLower();
            members = members.Add(GeneratorUtilities.CreateSingleVariableField(xfType, fieldName).WithModifiers(GeneratorUtilities.PrivateTokenList));

            //// NOTE: Ignore parameter "sender" since that is just the object raising the event, the handler
            //// will already know it so we don't need to pass it along.
            //// Second parameter is delegate
            IMethodSymbol delegateMethodSymbol = ((INamedTypeSymbol)eventSymbol.Type).DelegateInvokeMethod;
            // Parameters[1] is treated as the event args, so the event's delegate must have at
            // least two parameters. With fewer, the indexing throws while generating.
            TypeSyntax remappedEventArgsType = this._builder.Generator.QualifiedRenameVisitor.Visit(delegateMethodSymbol.Parameters[1].Type);
            var nativeEventArgsType = this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(delegateMethodSymbol.Parameters[1].Type);

            string methodName = "OnNativeElement_" + nativeEventName;

            ParameterListSyntax parameterList = SyntaxFactory.ParameterList();

            HashSet<string> parameterNames = new HashSet<string>();

            // The handler mirrors the native delegate's full parameter list, sender included, with
            // native-renamed types so it can be subscribed to the native event.
            foreach (var param in delegateMethodSymbol.Parameters)
            {
                ParameterSyntax paramSyntax = GeneratorUtilities.ToParameter(param.Name, this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(param.Type));
                parameterList = parameterList.AddParameters(paramSyntax);
                parameterNames.Add(param.Name);
            }

            List< StatementSyntax > statements = new List<StatementSyntax>();
            // GetTempLocalVariable picks a local name based on "elementArgs" that does not clash
            // with any delegate parameter name collected above.
            var localVar = TypeBuilderBase.GetTempLocalVariable(parameterNames, "elementArgs");
            statements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, localVar, this.ConvertToElementType(delegateMethodSymbol.Parameters[1].Type, SyntaxFactory.IdentifierName(delegateMethodSymbol.Parameters[1].Name), null)));
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("OnBefore" + mediatorEventName, true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(localVar))));
            // The XF handlers are raised with this mediator as the sender and the converted args,
            // between the OnBefore and OnAfter hooks, which receive the same converted object.
            statements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateInvocationExpression(SyntaxFactory.IdentifierName(fieldName), SyntaxFactory.Argument(SyntaxFactory.ThisExpression()), SyntaxFactory.Argument(SyntaxFactory.IdentifierName(localVar)))));
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("OnAfter" + mediatorEventName, true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(localVar))));

            members = members.Add(
                SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, methodName)
                .WithModifiers(GeneratorUtilities.PrivateTokenList)
                .WithParameterList(parameterList)
                .WithBody(SyntaxFactory.Block(statements)));

            //// Partial method to enable derived classes to do their conversions
            members = members.Add(GeneratorUtilities.CreatePartialMethod("OnBefore" + mediatorEventName, false).WithParameterList(GeneratorUtilities.ToParameterList("e", remappedEventArgsType)));
            members = members.Add(GeneratorUtilities.CreatePartialMethod("OnAfter" + mediatorEventName, false).WithParameterList(GeneratorUtilities.ToParameterList("e", remappedEventArgsType)));

            //// Event declaration which just hooks up the event handler
            members = members.Add(SyntaxFactory.EventDeclaration(xfType, mediatorEventName).WithAccessorList(TypeBuilderBase.CreateEventAccessors(mediatorEventName, methodName, fieldName, xfType, "NativeElement", null, false, null, null)).WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(implInterfaceType)));

            // Keyed as "Interface.EventName", so events with the same name from different
            // implementation interfaces stay separate entries.
            adapterClassDefinition.Events.Add(new MemberDeclarationItem(implInterfaceName + "." + mediatorEventName, members));

        }

        /// <summary>
        /// Emits the private (sender, PropertyChangedEventArgs) handler shared by both directions.
        /// It returns at once when no XF element is attached, maps the name through
        /// internalPropertyTable for the guard check, and runs the string overload inside
        /// try/finally with _currentInternalPropertyChanged set. For example, an XF "Spacing"
        /// change sets native Spacing, the native side raises "Spacing", that maps to the same
        /// shared name, and the echo returns early.
        /// </summary>
        private static MethodDeclarationSyntax CreateOnPropertyChangedMethod(string methodName, string internalPropertyTable)
        {
            // The string overload receives e.PropertyName, not the mapped name, because the switch
            // sections are keyed by XF or native member names.
            return SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, methodName)
                .WithModifiers(GeneratorUtilities.PrivateTokenList)
                .WithParameterList(
                    GeneratorUtilities.ToParameterList(new[] { GeneratorUtilities.ToParameter("sender", GeneratorUtilities.Object),
                    GeneratorUtilities.ToParameter("e", GeneratorUtilities.PropertyChangedEventArgs) }))
                .WithBody(SyntaxFactory.Block(
                    //// if (this.XamarinFormElement == null) return;
                    SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(true, GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName)),
                    SyntaxFactory.ReturnStatement()),

                     //// string internalProperty = e.PropertyName ?? "";
                    GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.String, "internalProperty", SyntaxFactory.BinaryExpression(
                        SyntaxKind.CoalesceExpression,
                        GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("e"), "PropertyName"), GeneratorUtilities.CreateLiteralExpression(""))),

                    //// if (internalPropTable.Count > 0 && !internalPropTable.TryGetValue(internalProperty, out internalProperty))
                    //// internalProperty = e.PropertyName;
                    SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,

                        SyntaxFactory.BinaryExpression(SyntaxKind.GreaterThanExpression, GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName(internalPropertyTable), "Count"), GeneratorUtilities.CreateLiteralExpression(0)),

                        SyntaxFactory.PrefixUnaryExpression(SyntaxKind.LogicalNotExpression, GeneratorUtilities.InvokeDictionaryTryGetValue(SyntaxFactory.IdentifierName(internalPropertyTable),
                            SyntaxFactory.IdentifierName("internalProperty"), SyntaxFactory.IdentifierName("internalProperty")))),

                        SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, SyntaxFactory.IdentifierName("internalProperty"),
                            GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("e"), "PropertyName")))),

                    //// if (internalProperty == _currentInternalPropertyChanged)
                    //// return;
                    SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.EqualsExpression, SyntaxFactory.IdentifierName("internalProperty"),
                        SyntaxFactory.IdentifierName(_currentInternalPropertyChangedField)), SyntaxFactory.ReturnStatement()),

                     //// var oldProperty = _currentInternalPropertyChanged
                    GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "oldProperty",
                        SyntaxFactory.IdentifierName(_currentInternalPropertyChangedField)),

                    ////_currentInternalPropertyChanged = internalProperty;
                    SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                        SyntaxFactory.IdentifierName(_currentInternalPropertyChangedField), SyntaxFactory.IdentifierName("internalProperty"))),

                    SyntaxFactory.TryStatement().WithBlock(
                        SyntaxFactory.Block(
                        GeneratorUtilities.CreateThisOrBaseMethodInvocation(methodName, true, GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateSimpleMemberAccess("e", "PropertyName"))))
                    ).WithFinally(
                        SyntaxFactory.FinallyClause(SyntaxFactory.Block(SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                            SyntaxFactory.IdentifierName(_currentInternalPropertyChangedField), SyntaxFactory.IdentifierName("oldProperty"))))))));
        }

        /// <summary>
        /// Generates an explicit interface method that forwards to the same method on
        /// NativeElement. Parameters are converted XF-to-native for the call, the second converter
        /// handles the element-side direction, and the return value is converted with
        /// ConvertToElementType using the method symbol, which enables the Android FromPixelUnits
        /// path for returns.
        /// </summary>
        private void CreateMethodItem(ClassDefinition adapterClassDefinition, string implInterfaceName, NameSyntax implInterfaceType, IMethodSymbol methodSymbol)
        {
            //// NOTE - Do not reuse because the nodes would be tied to other classes
            ParameterListSyntax parameterList;
            ArgumentListSyntax argList;
            SyntaxList<StatementSyntax> beforeStatements;
            SyntaxList<StatementSyntax> afterStatements;
            ISet< string > usedParams;
            // usedParams and the before/after statements come back from GetMethodParameters and
            // are passed to GetMethodBody, which places them around the native invocation and
            // returns the body and return type.
            TypeBuilder.GetMethodParameters(methodSymbol, this._builder.Generator.QualifiedRenameVisitor, this._builder.Generator.SyntaxGenerator,  (ITypeSymbol internalType, ExpressionSyntax argExpression, INamedTypeSymbol invokingType, ISymbol param) => this.ConvertToNativeType(internalType, argExpression, param), (ITypeSymbol internalType, ExpressionSyntax argExpression, INamedTypeSymbol invokingType, ISymbol param) => this.ConvertToElementType(internalType, argExpression, param), out parameterList, out argList, out beforeStatements, out afterStatements, out usedParams);
            
            string mediatorMethodName = this._builder.Generator.GetMemberName(methodSymbol).Identifier.ValueText;
            string nativeMethodName = this._builder.NativeGenerator.GetMemberName(methodSymbol).Identifier.ValueText;
            //// NOTE - Do not reuse because the nodes would be tied to other classes
            ExpressionSyntax name = GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), nativeMethodName);
            
            InvocationExpressionSyntax invoke = SyntaxFactory.InvocationExpression(name).WithArgumentList(argList);

            TypeSyntax returnType;
            var body = TypeBuilder.GetMethodBody(methodSymbol, invoke, beforeStatements, afterStatements, usedParams, this._builder.Generator.QualifiedRenameVisitor, (ITypeSymbol rt, ExpressionSyntax ex, INamedTypeSymbol t, ISymbol s) => ConvertToElementType(rt, ex, s), out returnType);

            // Keyed as "Interface.Method", so methods with the same name on different
            // implementation interfaces do not collide.
            adapterClassDefinition.Methods.Add(new MemberDeclarationItem(implInterfaceName + "." + mediatorMethodName, SyntaxFactory.MethodDeclaration(returnType, mediatorMethodName)
                .WithParameterList(parameterList).WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(implInterfaceType))
                .WithBody(SyntaxFactory.Block(body))));
        }

        /// <summary>
        /// Adds everything a root mediator owns: the NativeElement and XF element fields, the
        /// explicit IMediator (Source, Target), IXFMediator.SetSource and IDisposable.Dispose
        /// members, the two static name tables, the re-entrancy field and the XamarinFormElement
        /// property, whose setter drives OnElementChanged.
        /// </summary>
        private void CreateRootMediatorMembers(ClassDefinition adapterClassDefinition, TypeSyntax elementType, TypeSyntax nativeType)
        {
            //// this is a reference to the actual instance
            adapterClassDefinition.Fields.Add(new MemberDeclarationItem("NativeElement", GeneratorUtilities.CreateSingleVariableField(nativeType, "NativeElement").WithModifiers(GeneratorUtilities.InternalReadOnlyTokenList)));

            // _previousXfElement is internal and non-null only during OnElementChanged. Collection
            // removal lambdas use (_previousXfElement ?? XamarinFormElement) to recognise items
            // still parented to the outgoing element.
            adapterClassDefinition.Fields.Add(new MemberDeclarationItem(PreviousXFElementFieldName, GeneratorUtilities.CreateSingleVariableField(elementType, PreviousXFElementFieldName).WithModifiers(GeneratorUtilities.InternalTokenList)));
            adapterClassDefinition.Fields.Add(new MemberDeclarationItem(XFElementFieldName, GeneratorUtilities.CreateSingleVariableField(elementType, XFElementFieldName).WithModifiers(GeneratorUtilities.PrivateTokenList)));

            QualifiedNameSyntax imediatorType = SyntaxFactory.QualifiedName(this._builder.Generator.CompilerServicesNamespace, SyntaxFactory.IdentifierName("IMediator"));
            adapterClassDefinition.AddBaseType(SyntaxFactory.SimpleBaseType(imediatorType));

            //// NOTE - Do not reuse because the nodes would be tied to other classes
            adapterClassDefinition.Properties.Add(new MemberDeclarationItem(IMediatorSourcePropertyName, SyntaxFactory.PropertyDeclaration(GeneratorUtilities.Object, IMediatorSourcePropertyName)
                .WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(imediatorType))
                .WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(GeneratorUtilities.CreateThisOrBaseMemberAccess( XFElementFieldName)))))));

            adapterClassDefinition.Properties.Add(new MemberDeclarationItem("Target", SyntaxFactory.PropertyDeclaration(GeneratorUtilities.Object, "Target")
                .WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(imediatorType))
                .WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement")))))));

            QualifiedNameSyntax ixfmediatorType = SyntaxFactory.QualifiedName(this._builder.Generator.CompilerServicesNamespace, SyntaxFactory.IdentifierName("IXFMediator"));
            adapterClassDefinition.AddBaseType(SyntaxFactory.SimpleBaseType(ixfmediatorType));
            //// NOTE - Do not reuse because the nodes would be tied to other classes
            adapterClassDefinition.Methods.Add(new MemberDeclarationItem(IXFMediatorSetSourceMethodName, SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, IXFMediatorSetSourceMethodName)
                .WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(ixfmediatorType))
                .WithParameterList(GeneratorUtilities.ToParameterList("newSource", GeneratorUtilities.Object))
                .WithBody(SyntaxFactory.Block(
                SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(GeneratorUtilities.CreateThisOrBaseMemberAccess( XFElementPropertyName), SyntaxFactory.CastExpression(elementType, SyntaxFactory.IdentifierName("newSource"))))))));


            //// Implement IDisposable (if this fails then we may be creating an IMediator for some XF impl that has its own IDiposable implementation)
            adapterClassDefinition.Properties.Add(new MemberDeclarationItem("IDisposable.Dispose", SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, "Dispose")
                .WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("IDisposable"))))
                .WithBody(SyntaxFactory.Block(
                    SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(XFElementFieldName)), 
                        GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnXFElementChangedMethodName, true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(XFElementFieldName), GeneratorUtilities.Null)))))));

            QualifiedNameSyntax dictType = GeneratorUtilities.CreateDictionaryType(GeneratorUtilities.String, GeneratorUtilities.String, true);
            QualifiedNameSyntax dictIntrfaceType = GeneratorUtilities.CreateIDictionaryType(GeneratorUtilities.String, GeneratorUtilities.String);

            // Static readonly tables. A derived mediator's static constructor adds its renamed
            // properties to these inherited tables, and the handlers only consult a table when it
            // has at least one entry.
            adapterClassDefinition.Fields.Add(new MemberDeclarationItem(NativeToInternalTableName,
                GeneratorUtilities.CreateSingleVariableField(dictIntrfaceType, NativeToInternalTableName,  
                SyntaxFactory.ObjectCreationExpression(dictType).WithArgumentList(SyntaxFactory.ArgumentList())).WithModifiers(GeneratorUtilities.InternalStaticReadOnlyTokenList)));

            adapterClassDefinition.Fields.Add(new MemberDeclarationItem(XfToInternalTableName,
                GeneratorUtilities.CreateSingleVariableField(dictIntrfaceType, XfToInternalTableName,
                SyntaxFactory.ObjectCreationExpression(dictType).WithArgumentList(SyntaxFactory.ArgumentList())).WithModifiers(GeneratorUtilities.InternalStaticReadOnlyTokenList)));

            // Initialised to a value that is not a valid identifier, so before the first dispatch
            // it cannot equal a real property name and the guard never blocks it.
            adapterClassDefinition.Fields.Add(new MemberDeclarationItem(_currentInternalPropertyChangedField,
                GeneratorUtilities.CreateSingleVariableField(GeneratorUtilities.String, _currentInternalPropertyChangedField,
                GeneratorUtilities.CreateLiteralExpression("{_Nothing_}")).WithModifiers(GeneratorUtilities.PrivateTokenList)));
            ////        internal TElement XamarinFormElement
            ////        {
            ////            get {return this._xamarinFormElement;}
            ////            set 
            ////            { 
            ////                if (value != this._xamarinFormElement)
            ////                {
            ////                    var old = _xamarinFormElement;
            ////                    this._xamarinFormElement = value;
            ////                    try
            ////                    {
            ////                        this._previousXfElement = old;
            ////                        this.OnElementChanged(old, value);
            ////                    }
            ////                    finally
            ////                    {
            ////                        this._previousXfElement = null;
            ////                    }
            ////                }
            ////            }
            ////        }
            PropertyDeclarationSyntax pds = SyntaxFactory.PropertyDeclaration(elementType, XFElementPropertyName)
                .WithModifiers(GeneratorUtilities.InternalTokenList).WithAccessorList(
                    GeneratorUtilities.CreatePropertyAccessors(
                        SyntaxFactory.Block(SyntaxFactory.SingletonList<StatementSyntax>(SyntaxFactory.ReturnStatement(SyntaxFactory.IdentifierName(XFElementFieldName)))),
                        SyntaxFactory.Block(SyntaxFactory.SingletonList<StatementSyntax>(
                            SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.NotEqualsExpression, SyntaxFactory.IdentifierName("value"), SyntaxFactory.IdentifierName(XFElementFieldName)),
                                SyntaxFactory.Block(
                                    GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "old", SyntaxFactory.IdentifierName(XFElementFieldName)),
                                    SyntaxFactory.ExpressionStatement(
                                        SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, SyntaxFactory.IdentifierName(XFElementFieldName), SyntaxFactory.IdentifierName("value"))),
                                    SyntaxFactory.TryStatement(
                                        SyntaxFactory.Block(SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(GeneratorUtilities.CreateThisOrBaseMemberAccess( PreviousXFElementFieldName), SyntaxFactory.IdentifierName("old"))),
                                        GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnXFElementChangedMethodName, true,
                                        GeneratorUtilities.ToArgumentList(new ExpressionSyntax[] {  
                                            SyntaxFactory.IdentifierName("old"),  
                                            SyntaxFactory.IdentifierName("value") }))),
                                    SyntaxFactory.List<CatchClauseSyntax>(),
                                    SyntaxFactory.FinallyClause(SyntaxFactory.Block(SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(GeneratorUtilities.CreateThisOrBaseMemberAccess( PreviousXFElementFieldName), GeneratorUtilities.Null)))))))))));

            // The setter compares with != and skips OnElementChanged when the same element is
            // assigned again. _previousXfElement is reset to null in the finally even if
            // OnElementChanged throws.
            adapterClassDefinition.Properties.Add(new MemberDeclarationItem(XFElementPropertyName, pds));

            
        }

        /// <summary>
        /// Builds ((INotifyPropertyChanged)obj).PropertyChanged += this.Sink (or -= when hook is
        /// false). The cast targets the interface event, and the method group binds to the (object,
        /// PropertyChangedEventArgs) overload from CreateOnPropertyChangedMethod.
        /// </summary>
        private static StatementSyntax HookINPCEvent(bool hook, ExpressionSyntax inpcObject, SimpleNameSyntax inpcSinkMethod)
        {
            return SyntaxFactory.ExpressionStatement(
                SyntaxFactory.AssignmentExpression(hook ? SyntaxKind.AddAssignmentExpression : SyntaxKind.SubtractAssignmentExpression,
                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                    SyntaxFactory.ParenthesizedExpression(SyntaxFactory.CastExpression(GeneratorUtilities.INotifyPropertyChangedInterface, inpcObject)),
                        SyntaxFactory.IdentifierName("PropertyChanged")),

                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.ThisExpression(), inpcSinkMethod)));
        }

        /// <summary>
        /// Generates all sync code for one property (or one split piece) by appending to the shared
        /// lists. It emits name-table entries, a collection mediator factory plus field, release
        /// and create statements for collection properties, native-to-XF switch cases for read-only
        /// or two-way properties, and XF-to-native cases for properties with a native setter. Each
        /// generated piece is wrapped in compilationConstant.
        /// </summary>
        private void ProcessProperty(IPropertySymbol propertySymbol, bool shouldDefineProperty, SplitPropertyItem splitPropertyItem,
                           string nativeMemberName, string xfMemberName, ClassDefinition adapterClassDefinition, TypeSyntax xfElement, string newElementParamName,
                            string itemMediatorNamespace,
                            List< StatementSyntax > releaseMediatorStatements, List< StatementSyntax > createMediatorStatements, 
                            List< Tuple<string, ExpressionSyntax> > collectionMediatorFieldNames, 
                            List< SwitchSectionSyntax > nativePropSwitchSections, List< StatementSyntax > nativePropEmptyStatements,
                            List< SwitchSectionSyntax > elemPropSwitchSections, List< StatementSyntax > staticCtorStatements,
                            ExpressionSyntax compilationConstant)
        {
            // Collection handling applies only to unsplit properties. nativeType is the
            // collection's item type (its first type argument), or null when the property is not a
            // recognised collection.
            Tuple<INamedTypeSymbol, TypeSyntax> collType = splitPropertyItem == null ?  this._builder.Generator.GetCollectionType(propertySymbol.Type as INamedTypeSymbol) : null;
            INamedTypeSymbol nativeType = collType != null ? collType.Item1.TypeArguments[0] as INamedTypeSymbol : null;
            // An unprocessed non-collection property produces nothing. An unprocessed collection
            // still gets its Create…Mediator factory and then returns before any field or sync
            // code.
            if (!shouldDefineProperty && nativeType == null)
            {
                return;
            }

            string propertyName = propertySymbol.Name;

            // Entries are added only where a generator renamed the member. For example, native
            // name "ItemSpacing" for property "Spacing" emits
            // NativeToInternalTable.Add("ItemSpacing", "Spacing") in the static constructor.
            if (nativeMemberName != propertyName)
            {
                //// Create entries in our internal property tables so we know what to track
                staticCtorStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("Add", SyntaxFactory.IdentifierName(NativeToInternalTableName), GeneratorUtilities.CreateLiteralExpression(nativeMemberName), GeneratorUtilities.CreateLiteralExpression(propertyName)))));
            }

            //// NOTE: We're getting the XF property info but may not use it if it is split in which case we need to know what 
            //// the property should be named...
            if (xfMemberName != propertyName)
            {
                staticCtorStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("Add", SyntaxFactory.IdentifierName(XfToInternalTableName), GeneratorUtilities.CreateLiteralExpression(xfMemberName), GeneratorUtilities.CreateLiteralExpression(propertyName)))));
            }

            bool isLogicalChild = AttributeUtilities.GetAttribute(propertySymbol.GetAttributes(), typeof(LogicalChildrenAttribute).Name) != null;

            //// this.NativeElement.Prop
            MemberAccessExpressionSyntax nativeMemberAccess = GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), nativeMemberName);

            //// object to set on XF
            ExpressionSyntax xfValueExpression = splitPropertyItem == null ? this.ConvertToElementType(propertySymbol.Type, nativeMemberAccess, propertySymbol) :
                splitPropertyItem.Info.XfMediatorSyncInfo.FromNativeToXf( this.ConvertToElementType, nativeMemberAccess );

            //// for creating the native-side setter
            MemberAccessExpressionSyntax xfMemberAccess = GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName), xfMemberName);

            //// object to set on the native element
            ExpressionSyntax nativeValueExpression = splitPropertyItem == null ? this.ConvertToNativeType(propertySymbol.Type, xfMemberAccess, propertySymbol)
                : splitPropertyItem.Info.XfMediatorSyncInfo.FromXfToNative( this.ConvertToNativeType, xfMemberAccess);

            // The pixel wrapping for unsplit properties is done here because the converters skip
            // property symbols. ToPixelUnits applies to values going to native and FromPixelUnits
            // to values coming back.
            if(null == splitPropertyItem && this._builder.NativeGenerator is XamarinAndroidApiGenerator)
            {
                    // This is all for Dips that are set on property values such as Spacing which is an int in Java but a double in XF
                    if (this._builder.XFTypeBuilder.ShouldTreatAsPx(propertySymbol) == true)
                    {
                        nativeValueExpression = GeneratorUtilities.CreateMethodInvocation("ToPixelUnits", XamarinFormsTypeBuilder.PlatformAPIConverterType, new ExpressionSyntax[] { nativeValueExpression });
                        xfValueExpression = GeneratorUtilities.CreateMethodInvocation("FromPixelUnits", XamarinFormsTypeBuilder.PlatformAPIConverterType, new ExpressionSyntax[] { xfValueExpression });
                    }
            }
            if (nativeType != null)
            {
                TypeSyntax itemType = this._builder.Generator.QualifiedRenameVisitor.Visit(nativeType);
                TypeSyntax nativeItemType = this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(nativeType);


                // Field name is "_" plus the property name with a lowercase first letter plus
                // "Mediator", so Items becomes _itemsMediator.
                string collMediatorFieldName = "_" + propertyName.ToFirstCharLower() + MediatorSuffix;

                //// Get the item type info
                GeneratorTypeInfo itemTypeInfo = this._builder.Generator.GetTypeInfo(nativeType);

                NameSyntax mediatorType = null;
                const string IsTwoWayVarName = "IsTwoWay";
                string itemTwoWayFieldName = IsTwoWayVarName + propertyName + MediatorSuffix;
                // One IsTwoWay{Prop}Mediator flag per collection, initialised to true and passed
                // to whichever mediator the factory builds.
                adapterClassDefinition.Fields.Add(
                    new MemberDeclarationItem(itemTwoWayFieldName,
                    GeneratorUtilities.CreateSingleVariableField( GeneratorUtilities.Bool, itemTwoWayFieldName, GeneratorUtilities.CreateLiteralExpression(true)).
                    WithModifiers(GeneratorUtilities.PrivateTokenList)).WithIfDef(compilationConstant));

                string NewItemCreateMediatorMethodName = "Create" + propertyName + MediatorSuffix;
                const string SourceVarName = "source";
                const string TargetVarName = "target";

                // The factory Create{Prop}Mediator(IList<item>, IList<nativeItem>) returns null
                // when either list is null, so a collection missing on either side leaves the
                // field null.
                List< StatementSyntax > helperMethodStatements = new List< StatementSyntax >();

                //// if (null == source || null == target)
                //// {
                //// return null;
                //// }
                helperMethodStatements.Add(SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.LogicalOrExpression,
                    GeneratorUtilities.EqualsNull(true, SyntaxFactory.IdentifierName(SourceVarName)),
                     GeneratorUtilities.EqualsNull(true, SyntaxFactory.IdentifierName(TargetVarName))), SyntaxFactory.ReturnStatement(GeneratorUtilities.Null)));

                // Identical item types on both sides need no conversion, so a
                // CollectionSynchronizer<item> over the two lists is enough.
                if (itemType.IsEquivalentTo(nativeItemType))
                {
                    mediatorType = GeneratorUtilities.GetNamedType("CollectionSynchronizer", "Infragistics.Collections", new[] { itemType });
                    helperMethodStatements.Add(SyntaxFactory.ReturnStatement(SyntaxFactory.ObjectCreationExpression(mediatorType)
                        .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(SourceVarName),
                            SyntaxFactory.IdentifierName(TargetVarName),
                            GeneratorUtilities.CreateThisOrBaseMemberAccess(itemTwoWayFieldName)))));
                }
                else
                {
                    // Without type info for a differing item type no converter exists. An error is
                    // logged only for processed properties, and either way no factory, field or
                    // sync code is emitted.
                    if (itemTypeInfo == null)
                    {
                        if (shouldDefineProperty)
                        {
                            if (nativeType.DeclaredAccessibility != Accessibility.Public)
                            {
                                this._builder.Generator.LogError(propertySymbol, string.Format("Cannot access type information for the collection's non-public item type '{0}' when trying to generate a collection mediator. The item's type may not be marked with Widget or otherwise have a conversion mapped for it.", nativeType.GetNamespace() + "." + nativeType.Name));
                            }
                            else
                            {
                                this._builder.Generator.LogError(propertySymbol, string.Format("This is a collection of public types '{0}'. We won't have a mediator so we can't generator a collection mediator. Perhaps the API Generator needs to be updated for this scenario.", nativeType.GetNamespace() + "." + nativeType.Name));
                            }
                        }
                        return;
                    }

                    bool ownsMediator = this._builder.XFTypeBuilder.OwnsMediator(nativeType);
                    // Items that are XF wrapper types without their own mediator get a
                    // CollectionMediator typed with IXFMediator as the third argument. The
                    // mediator creates, attaches and detaches a per-item IXFMediator through the
                    // lambdas built below, with partial Created/Removed hooks around them.
                    if (this._builder.XFTypeBuilder.IsXamarinFormsWrapperType(nativeType) && !ownsMediator)
                    {
                        QualifiedNameSyntax xfMediatorType = SyntaxFactory.QualifiedName(this._builder.Generator.CompilerServicesNamespace, SyntaxFactory.IdentifierName("IXFMediator"));
                        mediatorType = GeneratorUtilities.GetNamedType("CollectionMediator", "Infragistics.Collections", new[] { itemType, nativeItemType, xfMediatorType });

                        string onMedRemovedMethodName = "On" + propertyName + "MediatorRemoved";
                        const string mediatorParamName = "m";
                        adapterClassDefinition.Methods.Add(new MemberDeclarationItem(onMedRemovedMethodName,  GeneratorUtilities.CreatePartialMethod(onMedRemovedMethodName, false) 
                             .WithParameterList(GeneratorUtilities.ToParameterList(mediatorParamName, xfMediatorType)),null).WithIfDef(compilationConstant));

                        string onMedCreatedMethodName = "On" + propertyName + "MediatorCreated";
                        adapterClassDefinition.Methods.Add(new MemberDeclarationItem(onMedCreatedMethodName, GeneratorUtilities.CreatePartialMethod(onMedCreatedMethodName, false)
                            .WithParameterList(GeneratorUtilities.ToParameterList(mediatorParamName, xfMediatorType)), null).WithIfDef(compilationConstant));

                        List<StatementSyntax> helperNativeStatements = new List<StatementSyntax>();
                        List<StatementSyntax> helperXfStatements = new List<StatementSyntax>();
                        // For logical-child collections, the add lambda sets the XF item's Parent
                        // to this element. The remove lambda clears Parent only when it still
                        // equals the outgoing element (or the current one when no swap is in
                        // progress), leaving items re-parented elsewhere untouched.
                        if (isLogicalChild)
                        {
                            helperNativeStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "elem",
                                SyntaxFactory.BinaryExpression(SyntaxKind.AsExpression,
                                    SyntaxFactory.CastExpression(GeneratorUtilities.Object, SyntaxFactory.IdentifierName("xf")), XamarinRendererTypeBuilder.XFElementType)));

                            helperNativeStatements.Add(SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("elem")),
                                SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName)))));


                            helperXfStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "elem",
                                SyntaxFactory.BinaryExpression(SyntaxKind.AsExpression,
                                    SyntaxFactory.CastExpression(GeneratorUtilities.Object, GeneratorUtilities.CreateSimpleMemberAccess(mediatorParamName, IMediatorSourcePropertyName)), XamarinRendererTypeBuilder.XFElementType)));

                            helperXfStatements.Add(SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,
                                GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("elem")), SyntaxFactory.BinaryExpression(SyntaxKind.EqualsExpression,
                                GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), SyntaxFactory.ParenthesizedExpression(SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                GeneratorUtilities.CreateThisOrBaseMemberAccess(PreviousXFElementFieldName), GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName))))), 
                                SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), GeneratorUtilities.Null))));
                        }
                        // The add lambda asks the factory for an item mediator for the native
                        // item, attaches the XF item with SetSource, calls the Created hook and
                        // returns the mediator.
                        helperNativeStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "mediator", GeneratorUtilities.CreateInvocationExpression(
                            GeneratorUtilities.CreateSimpleMemberAccess(PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator), XamarinObjectFactoryCreateMediatorMethodName),
                            SyntaxFactory.Argument(SyntaxFactory.IdentifierName("native")))));
                        helperNativeStatements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateMethodInvocation(IXFMediatorSetSourceMethodName, SyntaxFactory.IdentifierName("mediator"),
                                SyntaxFactory.IdentifierName("xf"))));
                        helperNativeStatements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(onMedCreatedMethodName,
                                true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("mediator") )));
                        helperNativeStatements.Add(SyntaxFactory.ReturnStatement(SyntaxFactory.IdentifierName("mediator")));

                        helperXfStatements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateMethodInvocation(IXFMediatorSetSourceMethodName, 
                            SyntaxFactory.IdentifierName(mediatorParamName), GeneratorUtilities.Null)));

                        helperXfStatements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(onMedRemovedMethodName,
                                true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(mediatorParamName))));


                        // Converters fall back with ??: if converting an XF item gives null,
                        // NativeFromXf creates a native counterpart, and if converting a native
                        // item gives null, XfFromNative creates the XF one. The arguments come
                        // from GetAdapterCreateArguments.
                        helperMethodStatements.Add(SyntaxFactory.ReturnStatement(SyntaxFactory.ObjectCreationExpression(mediatorType)
                                .WithArgumentList(
                                GeneratorUtilities.ToArgumentList( 
                                SyntaxFactory.IdentifierName(SourceVarName), 
                                SyntaxFactory.IdentifierName(TargetVarName),
                                GeneratorUtilities.CreateThisOrBaseMemberAccess(itemTwoWayFieldName),
                                SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(
                                helperNativeStatements
                                )).WithParameterList(GeneratorUtilities.ToParameterList( "xf", "native")),
                                SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(
                                helperXfStatements)).WithParameterList(GeneratorUtilities.ToParameterList(mediatorParamName)),
                                SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                    ConvertToNativeType(nativeType, SyntaxFactory.IdentifierName("xf"), null), SyntaxFactory.CastExpression(nativeItemType, 
                                    GeneratorUtilities.CreateInvocationExpression(
                                        GeneratorUtilities.CreateSimpleMemberAccess(
                                            PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator),
                                                XamarinObjectFactoryCreateNativeName),
                                                 this._builder.GetAdapterCreateArguments(propertySymbol.ContainingType, nativeType, false,  SyntaxFactory.Argument( SyntaxFactory.IdentifierName("xf"))
                                            ))))))).WithParameterList(GeneratorUtilities.ToParameterList("xf")),
                                SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                    ConvertToElementType(nativeType, SyntaxFactory.IdentifierName("n"), null), 
                                    SyntaxFactory.CastExpression( itemType,
                                    GeneratorUtilities.CreateInvocationExpression(
                                        GeneratorUtilities.CreateSimpleMemberAccess(
                                            PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator),
                                                XamarinObjectFactoryCreateXFName),
                                                 this._builder.GetAdapterCreateArguments(propertySymbol.ContainingType, nativeType, true, SyntaxFactory.Argument( SyntaxFactory.IdentifierName("n"))
                                        ))))))).WithParameterList(GeneratorUtilities.ToParameterList("n"))))));
                    }
                    else if (isLogicalChild)
                    {
                        // Reached for logical children whose items are not wrapper types, or are
                        // wrappers that own their mediator. The warning fires only in the
                        // non-wrapper case. The XF item type is reused as the third type argument,
                        // and the add lambda returns the item itself after setting Parent.
                        if (!this._builder.XFTypeBuilder.IsXamarinFormsWrapperType(nativeType))
                        {
                            this._builder.Generator.LogWarning(propertySymbol, "This collection property is marked as containing logical children but the items for the collection are not XamWrapper. If this is expected then please update the api generator. If the items should be BindableObject or derived then be sure to add the attribute use a base type of ElementBase or something similar.");
                        }
                        mediatorType = GeneratorUtilities.GetNamedType("CollectionMediator", "Infragistics.Collections", new[] { itemType, nativeItemType, itemType });
                        helperMethodStatements.Add(SyntaxFactory.ReturnStatement(SyntaxFactory.ObjectCreationExpression(mediatorType)
                            .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(SourceVarName),
                                SyntaxFactory.IdentifierName(TargetVarName),
                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(itemTwoWayFieldName),
                                    SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(
                                        GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "elem",
                                SyntaxFactory.BinaryExpression(SyntaxKind.AsExpression,
                                    SyntaxFactory.CastExpression(GeneratorUtilities.Object, SyntaxFactory.IdentifierName("xf")), XamarinRendererTypeBuilder.XFElementType)),
                                        SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("elem")),
                                            SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                            GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName)))),
                                            SyntaxFactory.ReturnStatement(SyntaxFactory.IdentifierName("xf")))).WithParameterList(GeneratorUtilities.ToParameterList(new[] { "xf", "native" })),


                                    SyntaxFactory.ParenthesizedLambdaExpression(SyntaxFactory.Block(


                                        GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "elem",
                                GeneratorUtilities.As(SyntaxFactory.IdentifierName("m"), XamarinRendererTypeBuilder.XFElementType)),
                                        SyntaxFactory.IfStatement(SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,
                                    GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("elem")), SyntaxFactory.BinaryExpression(SyntaxKind.EqualsExpression,
                                    GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), SyntaxFactory.ParenthesizedExpression(SyntaxFactory.BinaryExpression(SyntaxKind.CoalesceExpression,
                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(PreviousXFElementFieldName),
                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName))))),
                                            SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                            GeneratorUtilities.CreateSimpleMemberAccess("elem", "Parent"), GeneratorUtilities.Null)))))
                                    .WithParameterList(GeneratorUtilities.ToParameterList("m")),

                                    SyntaxFactory.ParenthesizedLambdaExpression(
                                        ConvertToNativeType(nativeType, SyntaxFactory.IdentifierName("p"), null)).WithParameterList(GeneratorUtilities.ToParameterList("p")),
                                    SyntaxFactory.ParenthesizedLambdaExpression(
                                        ConvertToElementType(nativeType, SyntaxFactory.IdentifierName("n"), null)).WithParameterList(GeneratorUtilities.ToParameterList("n"))))));


                    }
                    else
                    {
                        // Plain collections: CollectionMediator<item, nativeItem> with only
                        // per-item converters, and no parenting or per-item mediator.
                        mediatorType = GeneratorUtilities.GetNamedType("CollectionMediator", "Infragistics.Collections", new[] { itemType, nativeItemType });
                    
                        helperMethodStatements.Add(SyntaxFactory.ReturnStatement(
                            SyntaxFactory.ObjectCreationExpression(mediatorType)
                            .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(SourceVarName),
                                SyntaxFactory.IdentifierName(TargetVarName),
                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(itemTwoWayFieldName),
                                    SyntaxFactory.ParenthesizedLambdaExpression(
                                        ConvertToNativeType(nativeType, SyntaxFactory.IdentifierName("p"), null)).WithParameterList(GeneratorUtilities.ToParameterList("p")),
                                    SyntaxFactory.ParenthesizedLambdaExpression(
                                        ConvertToElementType(nativeType, SyntaxFactory.IdentifierName("n"), null)).WithParameterList(GeneratorUtilities.ToParameterList("n"))))));
                    }
                }

                adapterClassDefinition.Methods.Add(new MemberDeclarationItem(NewItemCreateMediatorMethodName, SyntaxFactory.MethodDeclaration(mediatorType, NewItemCreateMediatorMethodName)
                    .WithModifiers(GeneratorUtilities.PrivateTokenList).WithParameterList(GeneratorUtilities.ToParameterList(
                    new ParameterSyntax[] { GeneratorUtilities.ToParameter(SourceVarName, GeneratorUtilities.CreateIListType(itemType)),
                    GeneratorUtilities.ToParameter(TargetVarName, GeneratorUtilities.CreateIListType(nativeItemType))})).
                    WithBody(SyntaxFactory.Block(helperMethodStatements)),null).WithIfDef(compilationConstant));
                // Unprocessed collections stop here, once their factory exists, without a field or
                // any sync code.
                if (!shouldDefineProperty)
                {
                    return;
                }

                adapterClassDefinition.Fields.Add(new MemberDeclarationItem(collMediatorFieldName,GeneratorUtilities.CreateSingleVariableField(mediatorType, collMediatorFieldName).
                    WithModifiers(GeneratorUtilities.PrivateTokenList)).WithIfDef(compilationConstant));

                // The release statement disposes the mediator and nulls the field.
                // AddOnXamarinFormElementChanged places it before the create statement for the
                // same field.
                releaseMediatorStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(collMediatorFieldName)), 
                    SyntaxFactory.Block(GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation("Dispose", SyntaxFactory.IdentifierName(collMediatorFieldName))), 
                    SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, 
                    SyntaxFactory.IdentifierName(collMediatorFieldName), GeneratorUtilities.Null))))));

                //// This is always created in the OnXFChanged in order to initialized XF's backing store for the collection.
                createMediatorStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                    SyntaxFactory.IdentifierName(collMediatorFieldName), SyntaxFactory.InvocationExpression(GeneratorUtilities.CreateThisOrBaseMemberAccess(NewItemCreateMediatorMethodName),
                    GeneratorUtilities.ToArgumentList( GeneratorUtilities.CreateSimpleMemberAccess(newElementParamName, xfMemberName),  GeneratorUtilities.CreateSimpleMemberAccess(

                    GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), nativeMemberName)))))));

                string ifndef = this._builder.Generator.GetIfDef(propertySymbol);
                // Recorded with the property's own ifdef, so the UpdateFromSource block can group
                // the collection mediator fields into #if runs.
                collectionMediatorFieldNames.Add(Tuple.Create<string, ExpressionSyntax>(collMediatorFieldName, string.IsNullOrEmpty(ifndef) ? null: SyntaxFactory.IdentifierName(ifndef)));

                // When the native generator needs no setter, only the mediator keeps the contents
                // in sync and no property-level setters are generated.
                if (!this._builder.NativeTypeBuilder.Generator.NeedsPropertySetter(propertySymbol, splitPropertyItem) )
                {
                    return;
                }
                // Replacing the whole collection property goes through
                // OnXfCollectionPropertyChanged, which receives the mediator field by ref plus
                // both collections, the factory and a context. The flag is false in the
                // native-to-XF expression and true in the XF-to-native one, and each result is
                // cast back to the property type for its side.
                xfValueExpression = GeneratorUtilities.CreateInvocationExpression(GeneratorUtilities.CreateSimpleMemberAccess(
                    PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator),
                        "OnXfCollectionPropertyChanged"), SyntaxFactory.Argument(SyntaxFactory.IdentifierName(collMediatorFieldName)).WithRefOrOutKeyword( GeneratorUtilities.RefToken) ,
                    SyntaxFactory.Argument(xfMemberAccess), SyntaxFactory.Argument(nativeMemberAccess), SyntaxFactory.Argument(GeneratorUtilities.CreateLiteralExpression(false)), SyntaxFactory.Argument(SyntaxFactory.IdentifierName(NewItemCreateMediatorMethodName)), SyntaxFactory.Argument(this._builder.GetOnXfCollectionPropertyChangedContext(propertySymbol.ContainingType, nativeType)));
                xfValueExpression = SyntaxFactory.CastExpression( this._builder.Generator.QualifiedRenameVisitor.Visit(propertySymbol.Type), xfValueExpression);

                nativeValueExpression = GeneratorUtilities.CreateInvocationExpression(GeneratorUtilities.CreateSimpleMemberAccess(
                    PclTypeBuilder.GetExternalObjectFactoryExpression(this._builder.Generator),
                        "OnXfCollectionPropertyChanged"), SyntaxFactory.Argument(SyntaxFactory.IdentifierName(collMediatorFieldName)).WithRefOrOutKeyword( GeneratorUtilities.RefToken) ,
                    SyntaxFactory.Argument(xfMemberAccess), SyntaxFactory.Argument(nativeMemberAccess), SyntaxFactory.Argument(GeneratorUtilities.CreateLiteralExpression(true)), SyntaxFactory.Argument(SyntaxFactory.IdentifierName(NewItemCreateMediatorMethodName)), SyntaxFactory.Argument(this._builder.GetOnXfCollectionPropertyChangedContext(propertySymbol.ContainingType, nativeType)));
                nativeValueExpression = SyntaxFactory.CastExpression( this._builder.NativeGenerator.QualifiedRenameVisitor.Visit(propertySymbol.Type), nativeValueExpression);
            }

            // hasNativeSetter uses the XF generator's view, while the collection check above used
            // the native generator's. It decides whether an XF-to-native case is emitted.
            bool hasNativeSetter = this._builder.XFTypeBuilder.Generator.NeedsPropertySetter(propertySymbol, splitPropertyItem);

            AttributeData twoWayPropAttr = AttributeUtilities.GetAttribute(propertySymbol.GetAttributes(),
                typeof(XamTwoWayPropertyAttribute).Name);
            //// !hasNativeSetter is true for read-only properties.

            if (twoWayPropAttr != null ? GeneratorUtilities.GetBool(twoWayPropAttr.ConstructorArguments[0]) != false : !hasNativeSetter)
            {
                StatementSyntax setPariningStatement = null;
                StatementSyntax xfValueSetter;
                // On XF wrapper types the value is set with
                // IElementController.SetValueFromRenderer and the type's bindable property field,
                // chosen by GetDependencyPropertyName. For non-collection logical children,
                // SetParentFromNativeChange runs first with the element, its current value and the
                // native value.
                if (this._builder.XFTypeBuilder.IsXamarinFormsWrapperType(propertySymbol.ContainingType))
                {
                    MemberAccessExpressionSyntax nativeRead = GeneratorUtilities.CreateSimpleMemberAccess(xfElement, this._builder.XFTypeBuilder.GetDependencyPropertyName(xfMemberName, !hasNativeSetter));
                    if (isLogicalChild && nativeType == null)
                    {
                        setPariningStatement = GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation(
                            "SetParentFromNativeChange", IgBindableBaseType, new ExpressionSyntax[] {
                                GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName),
                                GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName), xfMemberName),
                                nativeMemberAccess
                            }));
                    }
                    //// ((IElementController)this.XamarinFormElement).SetValueFromRenderer(XfType.PropProperty, value);
                    xfValueSetter = SyntaxFactory.ExpressionStatement(
                        GeneratorUtilities.CreateInvocationExpression(
                            GeneratorUtilities.CreateSimpleMemberAccess(
                                SyntaxFactory.ParenthesizedExpression(SyntaxFactory.CastExpression(SyntaxFactory.QualifiedName(SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Xamarin"), SyntaxFactory.IdentifierName("Forms")), SyntaxFactory.IdentifierName("IElementController")), GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName))), "SetValueFromRenderer"),
                                new ArgumentSyntax[] { SyntaxFactory.Argument(nativeRead), SyntaxFactory.Argument(xfValueExpression) }
                            )
                        );
                }
                else
                {
                    if (nativeType == null && isLogicalChild)
                    {
                        this._builder.Generator.LogWarning(propertySymbol, "The specific property is marked as containing an object that should be treated as a logical child but it isn't a XamWrapper type. The api generator may need to be updated.");
                    }
                    // Non-wrapper types get a plain assignment to XamarinFormElement.{xfMember}.
                    xfValueSetter = SyntaxFactory.ExpressionStatement(
                                SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                    SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                                        GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName),
                                            SyntaxFactory.IdentifierName(xfMemberName)), xfValueExpression));
                }
                // The same setter, preceded by the parenting call when there is one, goes both
                // into the empty-name list (run for every property) and into a switch case keyed
                // by the native member name.
                if (setPariningStatement != null)
                {
                    nativePropEmptyStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, setPariningStatement));
                }
                nativePropEmptyStatements.Add(GeneratorUtilities.WithIfDef(compilationConstant, xfValueSetter));
                if (setPariningStatement is not null)
                {
                    nativePropSwitchSections.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.CreateSwitchSection( GeneratorUtilities.CreateLiteralExpression(nativeMemberName),
                        setPariningStatement, xfValueSetter, SyntaxFactory.BreakStatement())));
                }
                else
                {
                    nativePropSwitchSections.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.CreateSwitchSection(GeneratorUtilities.CreateLiteralExpression(nativeMemberName),
                        xfValueSetter, SyntaxFactory.BreakStatement())));

                }
            }

            // XF-to-native direction: assigns the converted XF value to
            // NativeElement.{nativeMember}, preceded by SetParentFromXfChange for non-collection
            // logical children, in a case keyed by the XF member name.
            if (hasNativeSetter)
            {
                StatementSyntax setPairingStatement = null;
                if (isLogicalChild && nativeType == null)
                {
                    setPairingStatement = GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation(
                        "SetParentFromXfChange", IgBindableBaseType, new ExpressionSyntax[] {
                            GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName),
                            nativeMemberAccess,
                            GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess(XFElementPropertyName),xfMemberName)
                        }));
                }
                //// this.NativeElement.Prop = value converted from the XF element
                StatementSyntax nativeValueSetter = SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateThisOrBaseMemberAccess("NativeElement"), nativeMemberName),
                nativeValueExpression));

                if (setPairingStatement != null)
                {

                    elemPropSwitchSections.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.CreateSwitchSection(GeneratorUtilities.CreateLiteralExpression(xfMemberName),
                        setPairingStatement, nativeValueSetter, SyntaxFactory.BreakStatement())));
                }
                else
                {
                    elemPropSwitchSections.Add(GeneratorUtilities.WithIfDef(compilationConstant, GeneratorUtilities.CreateSwitchSection(GeneratorUtilities.CreateLiteralExpression(xfMemberName),
                        nativeValueSetter, SyntaxFactory.BreakStatement())));
                }
            }
        }

        /// <summary>
        /// A property is processed only if both the native and XF generators include it, it is
        /// neither static nor an override, and GetActualMemberSymbol maps it to itself. Anything
        /// else is handled only through the collection path in ProcessProperty, or not at all.
        /// </summary>
        private bool ShouldProcessPropertyChanged(ISymbol symbolMember)
        {
            if (!this._builder.NativeTypeBuilder.Generator.ShouldIncludeMember(symbolMember))
            {
                return false;
            }
            if (!this._builder.XFTypeBuilder.Generator.ShouldIncludeMember(symbolMember))
            {
                return false;
            }
            if (symbolMember.IsStatic || symbolMember.IsOverride)
            {
                return false;
            }
            if (ApiGenerator.GetActualMemberSymbol(symbolMember) != symbolMember)
            {
                return false;
            }
            return true;
        }

    }

}
