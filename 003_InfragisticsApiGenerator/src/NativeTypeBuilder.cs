/*
 * Generates the members and constructor code that let a wrapper type react when its wrapped
 * implementation object raises PropertyChanged. InitializeTypeDefinition decides, per
 * non-interface, non-struct type, whether the type is the hierarchy level that subscribes to the
 * event. It then emits a private handler at that level, an internal dispatcher that is virtual or
 * override down the hierarchy, and a partial extension hook. AddPrimaryClassConstructorStatements
 * adds the matching subscription to the generated constructor, optionally through a weak reference
 * so the subscription does not keep the wrapper alive. Both methods use the same three method-name
 * constants, so the handler the constructor subscribes is the one the type definition declares.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using SyntaxFactory = Microsoft.CodeAnalysis.CSharp.SyntaxFactory;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Base class for native types
    /// </summary>
    internal abstract class NativeTypeBuilder : TypeBuilder
    {
        #region Constructor

        protected NativeTypeBuilder(ApiGenerator generator)
            : base(generator)
        {

        }

        #endregion Constructor


        #region Properties



        /// <summary>
        /// Set to true to always hook the property change notifications of the implementation on the base type of a hierarchy.
        /// </summary>
        protected virtual bool AlwaysHookINPC
        {
            get
            {
                // Derived builders can return false to move the subscription from the topmost
                // generated type to the root INotifyPropertyChanged type found by
                // GetRootINotifyPropertyChangedSymbol.
                return true;
            }
        }


        #endregion Properties


        #region Methods

        #region Overrides

        /// <summary>
        /// Adds statements to instantiate a generated type.
        /// </summary>
        protected override void AddPrimaryClassConstructorStatements(List<StatementSyntax> ctorStatements, INamedTypeSymbol symbol, bool isBaseConstructor, ExpressionSyntax implementationField, ExpressionSyntax implementationFieldValue)
        {
            // The hooking statements are appended after the base statements, so in the generated
            // constructor they run after whatever the base emits.
            base.AddPrimaryClassConstructorStatements(ctorStatements, symbol, isBaseConstructor, implementationField, implementationFieldValue);

            // Collection types get no property change subscription in their constructor.
            if (this.Generator.GetCollectionType(symbol) == null)
            {
                INamedTypeSymbol rootSymbol = this.GetRootINotifyPropertyChangedSymbol(symbol, true);
                bool isRoot = rootSymbol != null && symbol.Equals(rootSymbol);

                // With AlwaysHookINPC true, only a base constructor subscribes, whatever the root
                // is; with it false, only the root INotifyPropertyChanged type subscribes, so each
                // hierarchy subscribes once.
                if (this.AlwaysHookINPC ? isBaseConstructor : isRoot)
                {
                    // We need to pass in a reference to ourselves so we can use a weak reference.
                    ExpressionSyntax handlerExpr;

                    if (ShouldUseWeakEventHandler(symbol))
                    {
                        TypeSyntax typeSyntax = this.Generator.QualifiedRenameVisitor.Visit(symbol);
                        QualifiedNameSyntax weakRefType = GeneratorUtilities.CreateWeakReferenceTType(typeSyntax);

                        // Emits a self-removing handler: weakHandler starts as null so the lambda
                        // can refer to itself. While weakSelf still resolves, the lambda forwards
                        // (o, e) to the target's private handler; once the wrapper has been
                        // collected, it unsubscribes itself from the sender.
                        ctorStatements.AddRange(new StatementSyntax[] {
                            GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.PropertyChangedEventHandler, "weakHandler", GeneratorUtilities.Null),
                            GeneratorUtilities.CreateSingleVariableLocal(weakRefType, "weakSelf", SyntaxFactory.ObjectCreationExpression(weakRefType)
                                                .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.ThisExpression()))),
                            SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(SyntaxFactory.IdentifierName("weakHandler"),
                                SyntaxFactory.ParenthesizedLambdaExpression(GeneratorUtilities.ToParameterList("o", "e"),
                                SyntaxFactory.Block(
                                    GeneratorUtilities.CreateSingleVariableLocal(typeSyntax, "target", null),
                                    SyntaxFactory.IfStatement(GeneratorUtilities.CreateInvocationExpression(GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("weakSelf"), "TryGetTarget"),
                                            SyntaxFactory.Argument(SyntaxFactory.IdentifierName("target")).WithRefOrOutKeyword(GeneratorUtilities.OutToken)),
                                        SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateMethodInvocation(Implementation_PropChangedMethodImpl, SyntaxFactory.IdentifierName("target"), SyntaxFactory.IdentifierName("o"), SyntaxFactory.IdentifierName("e"))),
                                        SyntaxFactory.ElseClause(SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SubtractAssignmentExpression, 
                                                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.ParenthesizedExpression(SyntaxFactory.CastExpression(GeneratorUtilities.INotifyPropertyChangedInterface, SyntaxFactory.IdentifierName("o"))), SyntaxFactory.IdentifierName("PropertyChanged")),
                                                SyntaxFactory.IdentifierName("weakHandler"))))))))),
                        });

                        handlerExpr = SyntaxFactory.IdentifierName("weakHandler");
                    }
                    else
                    {
                        // Without weak references the private handler method group is subscribed
                        // directly, so the event source holds a strong reference to the wrapper.
                        handlerExpr = SyntaxFactory.IdentifierName(Implementation_PropChangedMethodImpl);
                    }

                    // An unsealed type always gets the subscription; a sealed type gets it only
                    // when it implements INotifyPropertyChanged.
                    if (symbol == null || !symbol.IsSealed || symbol.AllInterfaces.Any(i => i.Equals(Generator.INotifyPropertyChangedSymbol)))
                    {
                        StatementSyntax[] statements = GeneratorUtilities.GetHookInpcPropertyChangedStatements(SyntaxFactory.IdentifierName(this.ImplementationFieldName), handlerExpr, "inpc", true);
                        ctorStatements.AddRange(statements);
                    }
                }
            }
        }

        /// <summary>
        /// Builds the body of OnImplementation_PropertyChanged: an optional call up the hierarchy,
        /// then the partial hook, then raising the wrapper's own PropertyChanged when a root INPC
        /// type exists.
        /// </summary>
        protected virtual SyntaxList<StatementSyntax> CreatePropChangedMethodBody(bool isBaseImplementation, string propertyNameParameter, INamedTypeSymbol symbol, INamedTypeSymbol rootGeneratedINPCSymbol)
        {
            List<StatementSyntax> statements = new List<StatementSyntax>();

            // The type that subscribes has no generated parent dispatcher. Every other type first
            // forwards the name to the inherited method, since a call on this would recurse into
            // the method being built.
            if (!isBaseImplementation)
                statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(Implementation_PropChangedMethod, false, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(propertyNameParameter))));

            // The partial hook is invoked on every level; it compiles away when no partial
            // implementation is supplied.
            statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(Implementation_PropChangedMethodInternal, true, GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(propertyNameParameter))));

            if (null != rootGeneratedINPCSymbol)
            {
                // CreateInvokeINPCStatement may return null, which adds nothing; the flag tells it
                // whether this type is itself the root.
                StatementSyntax invokeStatement = this.CreateInvokeINPCStatement(symbol, rootGeneratedINPCSymbol != null && symbol.Equals(rootGeneratedINPCSymbol), propertyNameParameter);
                if (invokeStatement != null)
                    statements.Add(invokeStatement);
            }

            return SyntaxFactory.List(statements);
        }

        /// <summary>
        /// The private handler's body only unwraps e.PropertyName and passes it to the dispatcher,
        /// so subclasses override the string-based method rather than the event handler.
        /// </summary>
        protected virtual SyntaxList<StatementSyntax> CreatePropChangedMethodImplBody(ExpressionSyntax propertyName)
        {
            return SyntaxFactory.SingletonList<StatementSyntax>(
                    SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(GeneratorUtilities.CreateThisOrBaseMemberAccess(NativeTypeBuilder.Implementation_PropChangedMethod, true)).WithArgumentList(GeneratorUtilities.ToArgumentList(propertyName))));

        }

        /// <summary>
        /// These names are used both as declarations here and as call targets in constructor code,
        /// so renaming one requires both uses to agree.
        /// </summary>
        private const string Implementation_PropChangedMethodImpl = "OnImplementation_PropertyChangedImpl";
        protected const string Implementation_PropChangedMethod = "OnImplementation_PropertyChanged";
        private const string Implementation_PropChangedMethodInternal = "OnImplementation_PropertyChangedInternal";

        /// <summary>
        /// Initializes a type definition
        /// </summary>
        /// <param name="symbol">The symbol being generated</param>
        /// <param name="definition">The type definition</param>
        protected override void InitializeTypeDefinition(INamedTypeSymbol symbol, TypeDefinition definition)
        {
            base.InitializeTypeDefinition(symbol, definition);

            // Interfaces and structs get none of these members.
            switch (symbol.TypeKind)
            {
                case Microsoft.CodeAnalysis.TypeKind.Interface:
                case Microsoft.CodeAnalysis.TypeKind.Struct:
                    return;
            }

            string propertyChangedImpl = Implementation_PropChangedMethod;
            GeneratorTypeInfo baseTypeInfo = this.Generator.GetBaseTypeInfo(symbol);

            INamedTypeSymbol inpcImpl = null;
            bool hookINPC = false;

            bool addInpc = false;
            // Collection types leave inpcImpl null. With AlwaysHookINPC false, they then get no
            // members at all.
            if (Generator.GetCollectionType(symbol) == null)
            {
                // When the generator adds INotifyPropertyChanged itself, the interface is added
                // only on the root type of the hierarchy.
                if (this.Generator.ShouldImplementINotifyPropertyChanged())
                {
                    inpcImpl = this.GetRootINotifyPropertyChangedSymbol(symbol, true);
                    addInpc = inpcImpl != null && symbol.Equals(inpcImpl);
                }
                else
                {
                    // Otherwise the native PropertyChanged implementation is located, and its
                    // declaring type counts as the INPC implementation only if it is also a
                    // generated type.
                    ISymbol info = this.Generator.INotifyPropertyChangedSymbol.GetMembers().First(s => s.Kind == SymbolKind.Event) as IEventSymbol;
                    var eventImpl = symbol.FindImplementationForInterfaceMember(info) as IEventSymbol;

                    // if the types have been generated then we still need to use our methods.
                    // barring that, we'll use the one that's available natively
                    if (eventImpl != null && Generator.GetTypeInfo(eventImpl.ContainingType, false) != null)
                    {
                        inpcImpl = eventImpl.ContainingType;
                    }
                }
            }

            // Example: with AlwaysHookINPC true, a type with no generated base gets hookINPC true
            // and its subclasses false. With it false, only the type equal to inpcImpl subscribes.
            hookINPC = this.AlwaysHookINPC ? baseTypeInfo == null : inpcImpl != null && symbol.Equals(inpcImpl);

            if (addInpc)
                TypeBuilderBase.AddINotifyPropertyChanged(definition, symbol.IsSealed);

            // The dispatcher is emitted on every level when AlwaysHookINPC is true, so overrides
            // in subclasses always have a virtual to override.
            if (this.AlwaysHookINPC || inpcImpl != null)
            {
                SyntaxList<MemberDeclarationSyntax> children = SyntaxFactory.List<MemberDeclarationSyntax>();

                if (hookINPC)
                {
                    // OnImplementation_PropertyChangedImpl(sender, e)
                    MemberAccessExpressionSyntax memberAccess = SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.IdentifierName("e"), SyntaxFactory.IdentifierName("PropertyName"));

                    // The private handler exists only at the subscribing level, matching the
                    // method group or weak lambda target used in the constructor.
                    MethodDeclarationSyntax propertyChangedImplMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, Implementation_PropChangedMethodImpl)
                            .WithModifiers(GeneratorUtilities.PrivateTokenList)
                            .WithParameterList(GeneratorUtilities.ToParameterList(
                            GeneratorUtilities.ToParameter("sender", GeneratorUtilities.Object),
                            GeneratorUtilities.ToParameter("e", GeneratorUtilities.PropertyChangedEventArgs)))
                            .WithBody(SyntaxFactory.Block(CreatePropChangedMethodImplBody(memberAccess)));

                    children = children.Add(propertyChangedImplMethod);
                }

                string emptyParameterName = "propertyName";

                // Example: a type with a generated base gets internal override; a sealed top-level
                // type gets plain internal; an unsealed top-level type gets internal virtual.
                SyntaxTokenList publicVisibility = baseTypeInfo != null ? GeneratorUtilities.InternalOverrideTokenList :
                    symbol.IsSealed ? GeneratorUtilities.InternalTokenList : GeneratorUtilities.InternalVirtualTokenList;

                MethodDeclarationSyntax propChangeMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, propertyChangedImpl)
                    .WithModifiers(publicVisibility)
                    .WithParameterList(GeneratorUtilities.ToParameterList(emptyParameterName, GeneratorUtilities.String))
                    .WithBody(SyntaxFactory.Block(CreatePropChangedMethodBody(hookINPC, emptyParameterName, symbol, inpcImpl)));

                children = children.Add(propChangeMethod);

                // Declares the partial hook with the same string parameter, so hand-written code
                // can observe each forwarded property name.
                MethodDeclarationSyntax propertyChangedImplInternal =
                    GeneratorUtilities.CreatePartialMethod(Implementation_PropChangedMethodInternal, false).WithParameterList(
                        GeneratorUtilities.ToParameterList(emptyParameterName, GeneratorUtilities.String));

                children = children.Add(propertyChangedImplInternal);

                // All generated members are grouped under one item keyed by the dispatcher name.
                definition.Methods.Add(new MemberDeclarationItem(propertyChangedImpl, children, null));
            }
        }

        protected internal override bool NeedsSyncFlattenHelperMethods(IPropertySymbol property)
        {
            // Flatten sync helpers are also needed when the generator implements
            // INotifyPropertyChanged and the property's declaring type sits under a root INPC
            // type.
            return base.NeedsSyncFlattenHelperMethods(property) || (this.Generator.ShouldImplementINotifyPropertyChanged() && this.GetRootINotifyPropertyChangedSymbol(property.ContainingType, true) != null);
        }

        #endregion Overrides

        #endregion Methods
    }
}
