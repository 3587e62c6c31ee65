/*
 * Xamarin layer over NativeTypeBuilder that generates constructors for wrapper classes and adjusts
 * INPC hooking and event-change naming. Platform subclasses call AddMultiplePrimaryConstructors
 * with extra constructor descriptions; the iOS builder passes a handle constructor. It emits a
 * CreateImplementationInstance factory and, for root types with no base type info, the ctor-impl
 * method and a default constructor. It then emits one constructor per description. Each of these
 * chains to base with the supplied arguments, sets the implementation field through the ctor-impl
 * method on root types, and finally calls the on-create hook.
 */
using System;
using System.Linq;
using Microsoft.Build.Utilities;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Editing;
using static Microsoft.CodeAnalysis.CSharp.SyntaxFactory;

namespace Infragistics.ApiGenerator
{
    internal class XamarinNativeTypeBuilder : NativeTypeBuilder
    {
        public XamarinNativeTypeBuilder(XamarinNativeApiGenerator generator) 
            : base(generator)
        {
        }

        /// <summary>
        /// Returns false so AlwaysHookINPC is off for every Xamarin builder.
        /// </summary>
        protected override bool AlwaysHookINPC
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Tuple items are: Item1 the parameter list, Item2 the arguments forwarded to the base
        /// constructor, Item3 the modifiers, and Item4 an optional doc comment. The incoming
        /// internalObjectFullType is overwritten below.
        /// </summary>
        protected void AddMultiplePrimaryConstructors(ClassDefinition definition, INamedTypeSymbol symbol, GeneratorTypeInfo baseTypeInfo, GeneratorTypeInfo typeInfo, NameSyntax internalObjectFullType, params Tuple<ParameterListSyntax,ArgumentListSyntax,SyntaxTokenList,DocumentationCommentTriviaSyntax>[] ctorInfos)
        {
            SyntaxTokenList privateMethodModifiers;
            // Modifiers for CreateImplementationInstance. On a root type: abstract becomes
            // internal abstract, sealed becomes plain internal, anything else becomes internal
            // virtual. On a derived type it is an override, abstract override when abstract. For
            // example, a sealed class with a base type gets internal override.
            if (baseTypeInfo == null)
            {
                privateMethodModifiers = symbol.IsAbstract ? GeneratorUtilities.InternalAbstractTokenList : symbol.IsSealed ? GeneratorUtilities.InternalTokenList : GeneratorUtilities.InternalVirtualTokenList;
            }
            else
            {
                privateMethodModifiers = symbol.IsAbstract ? GeneratorUtilities.InternalAbstractOverrideTokenList : GeneratorUtilities.InternalOverrideTokenList;
            }

            // The return type comes from the root type info symbol, so overrides in derived types
            // keep the matching return type that an override requires.
            var owningWidgetType = Generator.GetRootTypeInfoSymbol(symbol);
            internalObjectFullType = (NameSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(owningWidgetType);

            var createImplMethod = MethodDeclaration(internalObjectFullType, "CreateImplementationInstance")
                .WithModifiers(privateMethodModifiers);

            // Abstract types declare the method without a body, ending in a semicolon.
            if (symbol.IsAbstract)
            {
                createImplMethod = createImplMethod.WithSemicolonToken(GeneratorUtilities.Semicolon);
            }
            else
            {
                // look for a void parameterless ctor
                var defaultCtor = symbol
                    .GetMembers()
                    .Where(s => s.Kind == SymbolKind.Method)
                    .Cast<IMethodSymbol>()
                    .Where(s => s.MethodKind == MethodKind.Constructor && s.Parameters.Length == 0)
                    .FirstOrDefault();
                // Only a public parameterless constructor qualifies; the generated body is return
                // new T().
                if (defaultCtor != null && GeneratorUtilities.IsPublic(defaultCtor))
                {
                    createImplMethod = createImplMethod.WithBody(Block(
                        ReturnStatement(
                            ObjectCreationExpression(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol))
                                .WithArgumentList(ArgumentList()))));
                }
                else
                {
                    // i don't know how to create the object, so don't write out this method; we'll need to add it by hand
                    createImplMethod = null;
                }
            }

            if (createImplMethod != null)
            {
                definition.Methods.Add(new MemberDeclarationItem("CreateImplementationInstance", createImplMethod));
            }

            // Root types only: adds the ctor-impl method and a default constructor that calls it
            // with ref to the implementation field and the implementation constructor parameter.
            if (baseTypeInfo == null)
            {
                definition.Methods.Add(new MemberDeclarationItem(CtorImplMethodName, CreateCtorImplMethod(symbol)));

                // default constructor
                var ctorDefinition = CreateDefaultPrimaryClassConstructor(symbol, baseTypeInfo, typeInfo, internalObjectFullType, 
                    GeneratorUtilities.CreateThisOrBaseMethodInvocation(CtorImplMethodName, true, ArgumentList(SeparatedList<ArgumentSyntax>(new[]
                    {
                        Argument(IdentifierName(ImplementationFieldName)).WithRefOrOutKeyword(GeneratorUtilities.RefToken),
                        Argument(IdentifierName(ImplementationCtorParameter))
                    }))));
                definition.Constructors.Add(new MemberDeclarationItem(typeInfo.Name, ctorDefinition));
            }
            
            // handle extra ctors
            foreach (var ctorInfo in ctorInfos)
            {
                var ctorModifiers = ctorInfo.Item3;

                var ctorDefinition = ConstructorDeclaration(typeInfo.Name)
                    .WithParameterList(ctorInfo.Item1)
                    .WithModifiers(ctorModifiers)
                    .WithBody(Block());

                // A custom doc comment is used whenever one is given, regardless of
                // IncludeDefaultCtorComment. The default comment naming the type appears only when
                // the flag is set and Item4 is null; otherwise there is no comment.
                if (Generator.IncludeDefaultCtorComment && ctorInfo.Item4 == null)
                {
                    ctorDefinition = ctorDefinition.WithLeadingTrivia(TypeBuilder.CreateDefaultConstructorTrivia(typeInfo.Name));
                }
                else if (ctorInfo.Item4 != null)
                {
                    ctorDefinition = ctorDefinition.WithLeadingTrivia(TypeBuilder.CreateDefaultConstructorTrivia(ctorInfo.Item4));
                }

                // Chains to the base constructor with the supplied arguments, for example
                // base(handle) for the iOS handle constructor.
                ctorDefinition = ctorDefinition.WithInitializer(
                    ConstructorInitializer(
                        SyntaxKind.BaseConstructorInitializer,
                        ctorInfo.Item2)
                    );

                // Only root types set up the implementation here, passing ref to the
                // implementation field and the result of CreateImplementationInstance() to the
                // ctor-impl method.
                if (baseTypeInfo == null)
                {
                    var createImplcall = InvocationExpression(GeneratorUtilities.CreateThisOrBaseMemberAccess("CreateImplementationInstance", true));
                    ctorDefinition = ctorDefinition.AddBodyStatements(GeneratorUtilities.CreateThisOrBaseMethodInvocation(CtorImplMethodName, true, ArgumentList(SeparatedList<ArgumentSyntax>(new[]
                    {
                        Argument(IdentifierName(ImplementationFieldName)).WithRefOrOutKeyword(GeneratorUtilities.RefToken),
                        Argument(createImplcall)
                    }))));
                }

                // The on-create hook is added last, so on root types it runs after the
                // implementation field has been assigned.
                ctorDefinition = ctorDefinition.AddBodyStatements(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnCreateImplMethodName, true));

                definition.Constructors.Add(new MemberDeclarationItem(typeInfo.Name, ctorDefinition));
            }
        }

        /// <summary>
        /// When the base yields null or empty for an event declared on a class, the name falls back
        /// to "OnEventChanged". Events on other type kinds keep the base result.
        /// </summary>
        protected override string GetOnEventChangedViewModelMethodName(IEventSymbol symbol)
        {
            var onEventChanged = base.GetOnEventChangedViewModelMethodName(symbol);
            if (String.IsNullOrEmpty(onEventChanged) &&
                symbol.ContainingType.TypeKind == TypeKind.Class)
            {
                return "OnEventChanged";
            }
            return onEventChanged;
        }
    }
}
