using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

using static Microsoft.CodeAnalysis.CSharp.SyntaxFactory;
using static Infragistics.ApiGenerator.GeneratorUtilities;

namespace Infragistics.ApiGenerator
{
    internal abstract class XamarinRendererNativeTypeBuilder : XamarinRendererTypeBuilder
    {
        #region Members

        /// <summary>
        /// The GeneratorAttributeInfo object for the assembly being generated.
        /// </summary>
        private readonly GeneratorAttributeInfo _xfAttributeInfo;

        /// <summary>
        /// The attribute type used when registering the generated renderers.
        /// </summary>
        private readonly NameSyntax _rendererAttributeType;

        /// <summary>
        /// The builder that creates the mediator classes.
        /// </summary>
        private readonly XamarinMediatorClassBuilder _mediatorBuilder;

        internal static readonly NameSyntax IControlRendererInterfaceType =
            QualifiedName(QualifiedName(QualifiedName(IdentifierName("Infragistics"), IdentifierName("XamarinForms")), IdentifierName("Controls")), IdentifierName("IControlRenderer"));
        #endregion // Members



        internal const string XFElementPropertyName = "XamarinFormElement";

        /// <summary>
        /// Type builder for the generated native types.
        /// </summary>
        protected internal readonly TypeBuilder NativeTypeBuilder;

        #region Constants

        /// <summary>
        /// The name of the factory table used to create native objects from Xamarin Forms objects.
        /// </summary>
        protected const string XfToNativeTableFieldName = "XFToNativeTable";

        /// <summary>
        /// The name of the factory table used to create Xamarin Forms objects from native objects.
        /// </summary>
        protected const string NativeToXfTableFieldName = "NativeToXfTable";

        #endregion // Constants

        internal const string NativeElementFieldName = "NativeElement";

        /// <summary>
        /// Returns the type of the event args passed to the renderer's OnElementChanged method.
        /// </summary>
        /// <param name="elementType"></param>
        /// <returns></returns>
        protected abstract TypeSyntax CreateElementChangedEventArgsType(TypeSyntax elementType);

        /// <summary>
        /// Returns the base type of the generated renderer.
        /// </summary>
        /// <param name="elementType"></param>
        /// <param name="nativeType"></param>
        /// <returns></returns>
        protected abstract NameSyntax CreateViewRendererType(TypeSyntax elementType, TypeSyntax nativeType);

        #region Base class overrides

        internal XamarinRendererNativeTypeBuilder(XamarinFormsApiGenerator xfGenerator, ApiGenerator nativeGenerator, Type namespaceAttributeType)
            : base(xfGenerator, nativeGenerator)
        {
            this.NativeTypeBuilder = (TypeBuilder)nativeGenerator.CreateTypeBuilder();
            this._rendererAttributeType = this.RendererAttributeType;

            this._xfAttributeInfo = new GeneratorAttributeInfo(new[] 
                { 
                    Tuple.Create(GeneratorAttribute.WidgetNamespace, namespaceAttributeType), 
                }, null);

            this._mediatorBuilder = new XamarinMediatorClassBuilder(this);
        }

        protected virtual ExpressionStatementSyntax CreateFactoryCreateMethod(INamedTypeSymbol symbol, bool isNativeToXf, TypeSyntax sourceType, TypeSyntax targetType, ArgumentListSyntax constructorArgs = null, ParameterListSyntax funcParameters = null)
        {
            // By default the factory lambda takes a single "ctx" parameter and the constructor
            // gets no arguments.
            if (funcParameters == null)
                funcParameters = ParameterList(SingletonSeparatedList(Parameter(Identifier("ctx"))));

            if (constructorArgs == null)
                constructorArgs = ArgumentList();

            // isNativeToXf chooses the table, and the source type becomes the key that the factory
            // is registered under.
            return CreateFactoryCreateMethod(this.Generator, symbol, isNativeToXf ? NativeToXfTableFieldName : XfToNativeTableFieldName, sourceType, targetType, constructorArgs, funcParameters);
        }

        protected static ExpressionStatementSyntax CreateFactoryCreateMethod(ApiGenerator generator, INamedTypeSymbol symbol, string tableName, TypeSyntax keyType, TypeSyntax typeToCreate, ArgumentListSyntax constructorArgs, ParameterListSyntax funcParameters)
        {
            return ExpressionStatement(
                GeneratorUtilities.CreateInvocationExpression(
                    GeneratorUtilities.CreateSimpleMemberAccess(
                        GeneratorUtilities.CreateSimpleMemberAccess(PclTypeBuilder.GetExternalObjectFactoryExpression(generator), tableName),
                        "Add"),
                    Argument(TypeOfExpression(keyType)),
                    Argument(ParenthesizedLambdaExpression(ObjectCreationExpression(typeToCreate).WithArgumentList(constructorArgs)).WithParameterList(funcParameters))));
        }

        /// <summary>
        /// Returns an expression that represents the creation of a native element.
        /// </summary>
        /// <param name="nativeType"></param>
        /// <returns></returns>
        protected virtual ExpressionSyntax CreateNativeElementExpression(TypeSyntax nativeType)
        {
            return ObjectCreationExpression(nativeType).WithArgumentList(ArgumentList());
        }

        #region CreateRendererClass

        /// <summary>
        /// Builds the renderer class: a partial internal class that derives from the platform view
        /// renderer and implements IControlRenderer. It is emitted inside the type's #if block.
        /// </summary>
        private void CreateRendererClass(CompilationBuilder builder, TypeSyntax xfElement, TypeSyntax nativeElement, string targetNamespace, string rendererClassName, string adapterClassName, bool isSealed, ExpressionSyntax compilationConstant)
        {
            ClassDefinition cd = new ClassDefinition(
                ClassDeclaration(rendererClassName)
                .WithModifiers(InternalPartialTokenList)
                .WithBaseList(ToBaseList(CreateViewRendererType(xfElement, nativeElement)))
                .WithLeadingTrivia(CarriageReturnLineFeed,
                    Trivia(DocumentCommentUtilities.CreateSingleLineComment(
                        DocumentCommentUtilities.CreateLiteral("A custom class that provides the visual representation for a "),
                        DocumentCommentUtilities.CreateSee(NameMemberCref(xfElement)),
                        DocumentCommentUtilities.CreateLiteral(" using a "),
                        DocumentCommentUtilities.CreateSee(NameMemberCref(nativeElement)),
                        DocumentCommentUtilities.CreateLiteral("."))
                    )
                ));

            // static constructor
            XamarinMediatorClassBuilder.AddStaticConstructor(rendererClassName, cd, null, new List<StatementSyntax>(), this);
            
            cd.AddBaseType(SimpleBaseType(IControlRendererInterfaceType));

            cd.Properties.Add(new MemberDeclarationItem("IControlRenderer.Control",
                    PropertyDeclaration(GeneratorUtilities.Object, "Control")
                        .WithExplicitInterfaceSpecifier(ExplicitInterfaceSpecifier(IControlRendererInterfaceType))
                            .WithAccessorList(CreatePropertyAccessors(
                                Block(
                                    ReturnStatement(CreateThisOrBaseMemberAccess("Control", true))))
                ))
            );

            // the type of the XF type and the adapter class.
            NameSyntax xfAdapterClassType;

            // For non-sealed types the mediator is generic over the XF and native element types.
            // Sealed types use the non-generic mediator name as it is.
            if (!isSealed)
            {
                xfAdapterClassType = GenericName(adapterClassName)
                    .WithTypeArgumentList(TypeArgumentList(SeparatedList(new[] { xfElement, nativeElement, })));
            }
            else
            {
                xfAdapterClassType = IdentifierName(adapterClassName);
            }

            cd.Fields.Add(new MemberDeclarationItem("_mediator",
                GeneratorUtilities.CreateSingleVariableField(xfAdapterClassType, "_mediator", null)
                    .WithModifiers(PrivateTokenList)));

            // generate a partial method that subclasses can implement to get element changed notification
            // less boilerplate then overriding the normal method, which they would have to call themselves
            var changedArgsType = this.CreateElementChangedEventArgsType(xfElement);
            cd.Methods.Add(new MemberDeclarationItem("OnAfterElementChanged", 
                CreatePartialMethod("OnAfterElementChanged", false).WithParameterList(ToParameterList(ToParameter("e", changedArgsType)))));

            // generate a partial method that's called when the native control is created so a user
            // can modify it
            cd.Methods.Add(new MemberDeclarationItem("InitializeNewControl", 
                CreatePartialMethod("InitializeNewControl", false).WithParameterList(ToParameterList(ToParameter("ctrl", nativeElement)))));

            cd.Methods.Add(new MemberDeclarationItem("OnControlCreated",
                CreatePartialMethod("OnControlCreated", false)));

            var methodStatements = new List<StatementSyntax>();

            // base method call
            methodStatements.Add(CreateThisOrBaseMethodInvocation("OnElementChanged", false, ToArgumentList(IdentifierName("e"))));

            // The native control is created only once per renderer. When the element changes
            // later, the existing control and mediator are reused, and InitializeNewControl runs
            // before SetNativeControl so user changes apply before the control is hosted.
            methodStatements.Add(IfStatement(EqualsNull(true, CreateThisOrBaseMemberAccess("Control", true)),
                Block(
                    CreateSingleVariableLocal(nativeElement, "native", CreateNativeElementExpression(nativeElement)),
                    CreateThisOrBaseMethodInvocation("InitializeNewControl", true, ToArgumentList(IdentifierName("native"))),
                    CreateThisOrBaseMethodInvocation("SetNativeControl", true, ToArgumentList(IdentifierName("native"))),
                    CreateThisOrBaseMethodInvocation("OnControlCreated", true))
            ));

            // The old element is detached from the mediator before the new one is attached, so the
            // mediator never points at an element that has been replaced.
            methodStatements.Add(IfStatement(EqualsNull(false, CreateSimpleMemberAccess("e", "OldElement")),
                Block(
                    IfStatement(EqualsNull(false, IdentifierName("_mediator")),
                        ExpressionStatement(
                            AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                CreateSimpleMemberAccess(IdentifierName("_mediator"), XFElementPropertyName),
                                Null)))
                    )
                ));

            // The mediator is created lazily with the native control. That control already exists
            // here because the block above ran first, so the order of these two blocks matters.
            methodStatements.Add(IfStatement(EqualsNull(false, CreateSimpleMemberAccess("e", "NewElement")),
                Block(
                    IfStatement(EqualsNull(true, IdentifierName("_mediator")),
                        ExpressionStatement(AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                        IdentifierName("_mediator"),
                        ObjectCreationExpression(xfAdapterClassType).WithArgumentList(ToArgumentList(CreateThisOrBaseMemberAccess("Control", true)))
                    ))),
                    ExpressionStatement(AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                        CreateSimpleMemberAccess("_mediator", XFElementPropertyName),
                        CreateSimpleMemberAccess("e", "NewElement")
                    ))
                )
            ));

            // The user hook runs last, after the control, mediator and element link are all set
            // up.
            methodStatements.Add(CreateThisOrBaseMethodInvocation("OnAfterElementChanged", true, ToArgumentList(IdentifierName("e"))));

            var elementChangedMethod = MethodDeclaration(GeneratorUtilities.Void, "OnElementChanged")
                .WithModifiers(ProtectedOverrideTokenList)
                .WithParameterList(ToParameterList(
                    ToParameter("e", changedArgsType)))
                .WithLeadingTrivia(CarriageReturnLineFeed, Trivia(DocumentCommentUtilities.CreateSingleLineComment(
                    DocumentCommentUtilities.CreateLiteral("Invoked when the element associated with the renderer has changed."))
                ))
            .WithBody(
                Block(methodStatements)
            );

            cd.Methods.Add(new MemberDeclarationItem("OnElementChanged", elementChangedMethod));

            // this method is a replacement for Dispose so that sub classes can
            // override generically and forgo calling the base method
            cd.Methods.Add(new MemberDeclarationItem("OnDisposeImpl",
                GeneratorUtilities.CreatePartialMethod("OnDisposeImpl", false).WithParameterList(
                    ToParameterList(ToParameter("disposing", Bool)))));

            var disposeMethodDeclaration = MethodDeclaration(GeneratorUtilities.Void, "Dispose")
                .WithModifiers(ProtectedOverrideTokenList)
                .WithParameterList(
                    ToParameterList(ToParameter("disposing", Bool)))
                .WithLeadingTrivia(CarriageReturnLineFeed, Trivia(DocumentCommentUtilities.CreateSingleLineComment(
                    DocumentCommentUtilities.CreateLiteral("Invoked when the renderer is being disposed."))
                ))
            .WithBody(
                Block(
                    CreateThisOrBaseMethodInvocation("Dispose", false, ToArgumentList(IdentifierName("disposing"))),
                    IfStatement(EqualsNull(false, IdentifierName("_mediator")),
                        ExpressionStatement(
                            AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
                                CreateSimpleMemberAccess(IdentifierName("_mediator"), XFElementPropertyName), Null))),
                    CreateThisOrBaseMethodInvocation("OnDisposeImpl",true, ToArgumentList(IdentifierName("disposing")))
                ));
            

            cd.Methods.Add(new MemberDeclarationItem("Dispose", disposeMethodDeclaration));
            
            // sort the class members
            cd.SortMembers(this.Generator.MemberItemComparer);

            builder.AddType(targetNamespace, GeneratorUtilities.WithIfDef(compilationConstant, cd.CreateType(true)), GeneratedTypeKind.MainPublicType);
        }

        #endregion // CreateRendererClass

        /// <summary>
        /// Creates a custom renderer type to represent the renderer for the indicated Xamarin Forms class.
        /// </summary>
        /// <param name="builder"></param>
        /// <param name="symbol"></param>
        /// <param name="namespace"></param>
        public override void CreateTypes(CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace)
        {
            // Wrapper types get a mediator class and, where needed, a renderer. Other types are
            // only recorded when they are collections whose first type argument is a wrapper type.
            if (XFTypeBuilder.IsXamarinFormsWrapperType(symbol))
            {
                // keep track of the quasi-view wrappers
                this._wrapperTypes.Add(symbol);

                // we're creating a peer class so let's get some common info
                GeneratorTypeInfo xfTypeInfo = this.Generator.GetTypeInfo(symbol, false);
                var xfTypeSyntax = this.Generator.QualifiedRenameVisitor.Visit(symbol);
                var nativeTypeSyntax = this.NativeGenerator.QualifiedRenameVisitor.Visit(symbol);
                var targetNamespace = @namespace;
                var rendererTypeName = xfTypeInfo.Name + RendererSuffix;
                var mediatorBuilder = xfTypeInfo.Name + "Mediator";
                // create the "mediator" class - this is a higher level "visual" type that builds on
                // a native control. while many types exist that can be used in a visual or can
                // represent a visual, the term mediator is used to convey the concept that this 
                // class *mediates* between the other *visuals* and the specific *visual* in this
                // renderer/mediator pair.
                this._mediatorBuilder.CreateClass(builder, symbol, @namespace, xfTypeSyntax, nativeTypeSyntax, targetNamespace, mediatorBuilder);
                if (XFTypeBuilder.NeedsRendererClass(symbol))
                {

                    this.CreateRendererClass(builder, xfTypeSyntax, nativeTypeSyntax, targetNamespace, rendererTypeName, mediatorBuilder, this.ShouldSealGeneratedType(symbol), this.Generator.GetIfDefExpression(symbol));
                }
            }
            else
            {
                var collectionTypes = this.Generator.GetCollectionType(symbol);

                // note we only handle those with a single generic type argument for now
                if (null != collectionTypes && collectionTypes.Item1.TypeArguments[0] is INamedTypeSymbol && XFTypeBuilder.IsXamarinFormsWrapperType((INamedTypeSymbol)collectionTypes.Item1.TypeArguments[0]))
                {
                    this._wrapperTypes.Add(symbol);
                }
            }
        }

        /// <summary>
        /// A callback on initializing the static ctor in the factory class.
        /// </summary>
        /// <param name="factoryCtorStatements"></param>
        protected override void InitializeFactoryClassStaticCtor(List<StatementSyntax> factoryCtorStatements)
        {
            base.InitializeFactoryClassStaticCtor(factoryCtorStatements);

            // register the external object registration class with PCL
            factoryCtorStatements.AddRange(PclTypeBuilder.GetExternalObjectRegistrationInitStatements(XamarinObjectRegistrationClassName, this));
            factoryCtorStatements.AddRange(PclTypeBuilder.GetExternalObjectRegistrationInitStatements(this.NativeTypeBuilder.ExternalObjectRegistrationClassName, this.NativeTypeBuilder));
            factoryCtorStatements.AddRange(PclTypeBuilder.GetExternalObjectRegistrationInitStatements(XFTypeBuilder.ExternalObjectRegistrationClassName, this.XFTypeBuilder));

            // generate methods that register the [api] generated derived classes with the external object
            // factory
            var sortedTypes = this._wrapperTypes
                .Where(s => !s.IsAbstract && !s.IsGenericType)
                .Select(s => new { FullName = this.Generator.GetTypeInfo(s, false).FullName, XFType = this.Generator.QualifiedRenameVisitor.Visit(s), NativeType = this.NativeGenerator.QualifiedRenameVisitor.Visit(s), Symbol = s })
                .OrderBy(n => n.FullName)
                .ToList();

            ExpressionSyntax statementIfDef = null;
            // Index where the next item's registrations will start. A #if is put on the statement
            // at this index and an #endif on the one before it, so only this item's own statements
            // fall inside the conditional block.
            int lastRegistrationIndex = factoryCtorStatements.Count;
            foreach (var item in sortedTypes)
            {
                // functions that register a ctor take an interface to the type 
                // as well (which is casted to the target type)

                // first register the native->xf version
                IMethodSymbol defaultCtor = item.Symbol.Constructors.FirstOrDefault(c => c.Parameters.Length == 0 && !c.IsStatic);

                // A factory entry builds the target with a parameterless object creation, so it is
                // only emitted when a non-static zero-argument constructor is reachable from
                // generated code. NotApplicable is accepted alongside public, internal and
                // protected-internal.
                if (null != defaultCtor && (defaultCtor.DeclaredAccessibility == Accessibility.NotApplicable || defaultCtor.DeclaredAccessibility == Accessibility.Public || defaultCtor.DeclaredAccessibility == Accessibility.Internal || defaultCtor.DeclaredAccessibility == Accessibility.ProtectedOrInternal))
                {
                    factoryCtorStatements.Add(this.CreateFactoryCreateMethod(item.Symbol, true, item.NativeType, item.XFType));

                    var nti = this.NativeGenerator.GetTypeInfo(item.Symbol, false);

                    // The Native-to-XF entry is always added above. The XF-to-native entry is
                    // added for non-abstract types, and for abstract ones only when native type
                    // info exists and is not suppressed.
                    if (!item.Symbol.IsAbstract || (null != nti && !nti.IsSuppressed))
                    {
                        // now register the xf->native version - for abstract types only if the native type info exists and isn't suppressed
                        factoryCtorStatements.Add(this.CreateFactoryCreateMethod(item.Symbol, false, item.XFType, item.NativeType));
                    }
                }
                else
                {
                    this.Generator.LogWarning(item.Symbol, "This class has no parameterless constructor so we will not be able to automatically generate an instance of a native or XF type if that is needed.");
                }

                if (XFTypeBuilder.IsXamarinFormsWrapperType(item.Symbol))
                {
                    // register the xfelement/native element constructor also
                    GeneratorTypeInfo xfTypeInfo = this.Generator.GetTypeInfo(item.Symbol, false);
                    var mediatorBuilder = xfTypeInfo.Name + "Mediator";

                    // determine what the generic type parameters are
                    var targetNamespace = xfTypeInfo.Namespace;
                    // This must match the mediator type chosen in CreateRendererClass. Sealed
                    // wrappers use the plain mediator name, and others use the mediator generic
                    // over the XF and native types.
                    NameSyntax xfAdapterType = ShouldSealGeneratedType(item.Symbol)
                            ? (NameSyntax)IdentifierName(mediatorBuilder)
                            : GeneratorUtilities.GetNamedType(mediatorBuilder, targetNamespace, new TypeSyntax[] { item.XFType, item.NativeType });

                    // register the native element -> adapter method
                    factoryCtorStatements.Add(CreateFactoryCreateMethod(this.Generator, item.Symbol, "XfMediatorTable", item.NativeType, xfAdapterType,
                        constructorArgs: GeneratorUtilities.ToArgumentList(CastExpression(item.NativeType, IdentifierName("o"))),
                        funcParameters: GeneratorUtilities.ToParameterList("o")));
                }

                var ifdef = this.Generator.GetIfDefExpression(item.Symbol);

                // only create the if define once but we do need to adjust it as we loop
                if (!GeneratorUtilities.AreEquivalent(ifdef, statementIfDef))
                {
                    // The previous run had a condition, so its block is closed after the last
                    // statement that run added, not after the statement about to receive an
                    // opening #if.
                    if (null != statementIfDef)
                    {
                        // close out the last block
                        factoryCtorStatements[lastRegistrationIndex - 1] = GeneratorUtilities.AddTrailingTrivia(factoryCtorStatements[lastRegistrationIndex - 1], GeneratorUtilities.CreateEndIfDirective());
                    }

                    // This assumes the current item added at least one statement at
                    // lastRegistrationIndex. If it added none, the index equals the list count and
                    // the indexer throws.
                    if (null != ifdef)
                    {
                        // start a block
                        factoryCtorStatements[lastRegistrationIndex] = GeneratorUtilities.AddLeadingTrivia(factoryCtorStatements[lastRegistrationIndex], GeneratorUtilities.CreateIfDirective(ifdef));
                    }

                    statementIfDef = ifdef;
                }

                // keep track of the last index we added a registration statement since that is where
                // we will end the #if if needed
                lastRegistrationIndex = factoryCtorStatements.Count;
            }

            // The loop only closes a block when the condition changes, so a block still open after
            // the last item has to be closed here.
            if (null != statementIfDef)
            {
                // end the last block
                GeneratorUtilities.AddEndIf(factoryCtorStatements);
            }
        }

        internal override void OnBeforeCreateTypes(CompilationBuilder builder)
        {
            // The list is cleared at the start of each generation pass so that wrapper types from
            // an earlier pass are not registered twice in the factory constructor.
            this._wrapperTypes.Clear();
            base.OnBeforeCreateTypes(builder);
        }
        #endregion // Base class overrides


        #region Fields

        private readonly List<INamedTypeSymbol> _wrapperTypes = new List<INamedTypeSymbol>();
        #endregion // Fields

        #region Properties
        protected virtual NameSyntax RendererAttributeType
        {
            get { return XamarinRendererTypeBuilder.XamarinRendererAttributeType; }
        }
        #endregion // Properties

        /// <summary>
        /// Returns any additional args that needs to be supplied for XfToNative conversions (or the creation of the Android peer object). 
        /// This is also called when converting the contents of object collections to create the child 
        /// object.
        /// </summary>
        /// <param name="adapterClassSymbol">The symbol of the adapter class.</param>
        /// <param name="collectionItemType">The type of item in the collection. This can be null.</param>
        /// <param name="isCreatingXf">True if creating the type, false if creating the native type.</param>
        /// <param name="arguments">Any args (currently from a CreateMediator call) that has already been supplied. The implementation 
        /// should append to these args, not replace them.</param>
        /// <remarks>This argument list will need to include a source argument for all types that require 
        /// an explicit 'this' reference.</remarks>
        protected internal virtual ArgumentSyntax[] GetAdapterCreateArguments(INamedTypeSymbol adapterClassSymbol, INamedTypeSymbol collectionItemType, bool isCreatingXf, ArgumentSyntax[] arguments)
        {
            // By default one null argument is appended to the caller's arguments, so overrides
            // should append to the list rather than replace it. For example, arguments [a] become
            // [a, null].
            return arguments.Concat(new ArgumentSyntax[] { Argument(GeneratorUtilities.Null) }).ToArray();
        }

        /// <summary>
        /// Returns an expression that serves as the context used when wiring collection notifications. 
        /// </summary>
        /// <param name="symbol">The symbol of the collection class.</param>
        /// <param name="collectionItemType">The type of item in the collection.</param>
        /// <returns>If there is no special context required then Null should be returned.</returns>
        protected internal virtual ExpressionSyntax GetOnXfCollectionPropertyChangedContext(INamedTypeSymbol symbol, INamedTypeSymbol collectionItemType)
        {
            return GeneratorUtilities.Null;
        }
    }
}
