/*
 * Generates, as Roslyn syntax, an internal adapter class that converts between a delegate type as
 * the source declares it and the same delegate under the generator's renamed types. CreateWrapper
 * assembles the class from the other builders. It gets two readonly fields, Inner and Outer. It
 * gets two constructors, each of which stores the delegate it is given and makes the opposite
 * delegate bound to a private forwarding method. It also gets static Get and Set helpers that turn
 * one form into the other through a ref-held adapter. NeedsPropertyWrapper and GetWrapperInfo
 * decide whether a field or property needs such an adapter, and GetPropertyWrapperClassName names
 * the class.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Generic;

namespace Infragistics.ApiGenerator
{
    internal static class DelegateWrapperBuilder
    {
        /// <summary>
        /// Name of the field typed with the delegate as originally declared, written with fully
        /// qualified names.
        /// </summary>
        internal const string InnerDelegateFieldName = "Inner";

        /// <summary>
        /// Name of the field typed with the delegate as the generator's rename visitor emits it.
        /// </summary>
        internal const string OuterDelegateFieldName = "Outer";

        /// <summary>
        /// Name of the generated static helper that takes the renamed delegate and yields the
        /// original one.
        /// </summary>
        internal const string SetMethodName = "Set";

        /// <summary>
        /// Name of the generated static helper that takes the original delegate and yields the
        /// renamed one.
        /// </summary>
        internal const string GetMethodName = "Get";

        /// <summary>
        /// With isInnerDelegateType true, emits a constructor that takes the renamed delegate,
        /// stores it in Outer and sets Inner to a new original-typed delegate over
        /// internalMethodName. With it false, the roles are mirrored. The two constructors differ
        /// only in parameter type, so `new ClassName(x)` in Get and Set picks one by the static
        /// type of x.
        /// </summary>
        private static ConstructorDeclarationSyntax CreateConstructor(
            string className,
            TypeSyntax innerType,
            TypeSyntax outerType,
            string internalMethodName,
            bool isInnerDelegateType)
        {
            return SyntaxFactory.ConstructorDeclaration(className)
                .WithModifiers(GeneratorUtilities.PublicTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    "value", isInnerDelegateType ? outerType : innerType))
                .WithBody(SyntaxFactory.Block(
                SyntaxFactory.ExpressionStatement(
                    SyntaxFactory.AssignmentExpression(
                        SyntaxKind.SimpleAssignmentExpression,
                        GeneratorUtilities.CreateThisOrBaseMemberAccess(
                            isInnerDelegateType ? OuterDelegateFieldName : InnerDelegateFieldName, true),
                        SyntaxFactory.IdentifierName("value"))),
                    SyntaxFactory.ExpressionStatement(
                        SyntaxFactory.AssignmentExpression(
                            SyntaxKind.SimpleAssignmentExpression,
                            GeneratorUtilities.CreateThisOrBaseMemberAccess(
                                isInnerDelegateType ? InnerDelegateFieldName : OuterDelegateFieldName, true),
                            SyntaxFactory.ObjectCreationExpression(isInnerDelegateType ? innerType : outerType)
                                .WithArgumentList(GeneratorUtilities.ToArgumentList(
                                    GeneratorUtilities.CreateThisOrBaseMemberAccess(internalMethodName, true)))))));
        }

        /// <summary>
        /// Builds a private method with the signature of the delegate's Invoke method that forwards
        /// each call to the opposite field. The inner variant has original types and calls Outer.
        /// The outer variant has renamed types and calls Inner.
        /// </summary>
        private static MethodDeclarationSyntax CreateDelegateMethod(
            ApiGenerator generator,
            INamedTypeSymbol delegateType,
            string methodName,
            bool isInnerDelegateType)
        {
            // The inner variant must match the original delegate's signature, so it uses plain
            // qualified names. The outer variant must match the renamed delegate, so it uses the
            // generator's rename visitor.
            SyntaxSymbolVisitor qualifiersVisitor = isInnerDelegateType ?
                SyntaxSymbolVisitor.DefaultWithQualifiers : generator.QualifiedRenameVisitor;

            IMethodSymbol methodSymbol = delegateType.DelegateInvokeMethod;
            ParameterListSyntax parameters;
            ArgumentListSyntax arguments;
            SyntaxList<StatementSyntax> statements;
            SyntaxList<StatementSyntax> delegateStatements;
            ISet<string> aliases;
            // The argument and result converters are passed in opposite order for the two
            // variants. This makes values crossing from the original side to the renamed side
            // convert one way and values crossing back convert the other.
            TypeBuilder.GetMethodParameters(
                methodSymbol,
                qualifiersVisitor,
                generator.SyntaxGenerator,
                isInnerDelegateType ? new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertFromType) :
                    new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertToType),
                isInnerDelegateType ? new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertToType) :
                    new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertFromType),
                out parameters,
                out arguments,
                out statements,
                out delegateStatements,
                out aliases,
                true);

            // The call goes through `this.` to the opposite field and passes the arguments already
            // converted by GetMethodParameters.
            var delegateInvocation = SyntaxFactory.InvocationExpression(
                GeneratorUtilities.CreateThisOrBaseMemberAccess(isInnerDelegateType ? OuterDelegateFieldName : InnerDelegateFieldName, true))
                .WithArgumentList(arguments);

            TypeSyntax returnType;
            // GetMethodBody combines the preparatory statements, the invocation and any result
            // conversion, and reports the return type the method must declare.
            SyntaxList<StatementSyntax> body = TypeBuilder.GetMethodBody(
                methodSymbol,
                delegateInvocation,
                statements,
                delegateStatements,
                aliases,
                qualifiersVisitor,
                isInnerDelegateType ? new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertToType) :
                    new Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax>(generator.ConvertFromType),
                out returnType);

            return SyntaxFactory.MethodDeclaration(returnType, methodName)
                .WithModifiers(GeneratorUtilities.PrivateTokenList)
                .WithParameterList(parameters)
                .WithBody(SyntaxFactory.Block(body));
        }

        /// <summary>
        /// Emits `static Outer Get(ref ClassName wrapper, Inner inner)`. It reuses the adapter held
        /// in wrapper while it still wraps the same inner delegate, so repeated reads return the
        /// same Outer instance. A new or different inner delegate replaces the adapter, and a null
        /// one clears it.
        /// </summary>
        private static MethodDeclarationSyntax CreateGetMethod(
            string className,
            TypeSyntax innerType,
            TypeSyntax outerType)
        {
            // The ref parameter lets the generated code keep the cached adapter in the caller's
            // field between calls.
            return SyntaxFactory.MethodDeclaration(outerType, GetMethodName)
                .WithModifiers(GeneratorUtilities.InternalStaticTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    GeneratorUtilities.ToParameter("wrapper", SyntaxFactory.IdentifierName(className)).WithModifiers(GeneratorUtilities.RefTokenList),
                    GeneratorUtilities.ToParameter("inner", innerType)))
                .WithBody(SyntaxFactory.Block(
                    /**
                     * If inner == null {
                     *      If wrapper != null {
                     *          wrapper = null
                     *      }
                     *      Return null
                     * } Else {
                     *      If (wrapper == null || wrapper.Inner != inner) {
                     *          wrapper = new Wrapper(inner)
                     *      }
                     *      Return wrapper.Outer
                     * }             
                     **/
                    SyntaxFactory.IfStatement(
                        GeneratorUtilities.EqualsNull(true, SyntaxFactory.IdentifierName("inner")),
                        SyntaxFactory.Block(
                            SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("wrapper")),
                                SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(
                                    SyntaxKind.SimpleAssignmentExpression,
                                    SyntaxFactory.IdentifierName("wrapper"),
                                    GeneratorUtilities.Null))),
                            SyntaxFactory.ReturnStatement(GeneratorUtilities.Null)),
                        SyntaxFactory.ElseClause(SyntaxFactory.Block(
                            SyntaxFactory.IfStatement(
                                SyntaxFactory.BinaryExpression(
                                    SyntaxKind.LogicalOrExpression,
                                    GeneratorUtilities.EqualsNull(true, SyntaxFactory.IdentifierName("wrapper")),
                                    SyntaxFactory.BinaryExpression(
                                        SyntaxKind.NotEqualsExpression,
                                        GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("wrapper"), InnerDelegateFieldName),
                                        SyntaxFactory.IdentifierName("inner"))),
                                SyntaxFactory.ExpressionStatement(
                                    SyntaxFactory.AssignmentExpression(
                                        SyntaxKind.SimpleAssignmentExpression,
                                        SyntaxFactory.IdentifierName("wrapper"),
                                        SyntaxFactory.ObjectCreationExpression(SyntaxFactory.IdentifierName(className))
                                            .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("inner")))))),
                            SyntaxFactory.ReturnStatement(
                                GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("wrapper"), OuterDelegateFieldName)))))));
        }

        /// <summary>
        /// Emits `static Inner Set(ref ClassName wrapper, Outer outer)`. Unlike Get it never
        /// reuses: every non-null outer gets a fresh adapter, built by the constructor whose
        /// parameter is the renamed type, and a null outer stores and returns null.
        /// </summary>
        private static MethodDeclarationSyntax CreateSetMethod(
            string className,
            TypeSyntax innerType,
            TypeSyntax outerType)
        {
            return SyntaxFactory.MethodDeclaration(innerType, SetMethodName)
                .WithModifiers(GeneratorUtilities.InternalStaticTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    GeneratorUtilities.ToParameter("wrapper", SyntaxFactory.IdentifierName(className)).WithModifiers(GeneratorUtilities.RefTokenList),
                    GeneratorUtilities.ToParameter("outer", outerType)))
                .WithBody(SyntaxFactory.Block(
                    /**
                     * wrapper = outer != null ? new Wrapper(outer) : null
                     * return wrapper == null ? null : wrapper.Inner;
                     **/
                    SyntaxFactory.ExpressionStatement(
                        SyntaxFactory.AssignmentExpression(
                            SyntaxKind.SimpleAssignmentExpression,
                            SyntaxFactory.IdentifierName("wrapper"),
                            SyntaxFactory.ConditionalExpression(
                                GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("outer")),
                                SyntaxFactory.ObjectCreationExpression(SyntaxFactory.IdentifierName(className))
                                    .WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("outer"))),
                                GeneratorUtilities.Null))),
                    SyntaxFactory.ReturnStatement(SyntaxFactory.ConditionalExpression(
                        GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("wrapper")),
                        GeneratorUtilities.CreateSimpleMemberAccess("wrapper", InnerDelegateFieldName),
                        GeneratorUtilities.Null))));
        }

        /// <summary>
        /// Assembles the adapter class. Each constructor is paired with the forwarding method its
        /// object creation binds to: the constructor taking the renamed delegate creates Inner over
        /// InnerImpl, and the one taking the original delegate creates Outer over OuterImpl.
        /// </summary>
        internal static TypeDefinition CreateWrapper(ApiGenerator generator, string className, INamedTypeSymbol delegateType)
        {
            ClassDefinition wrapper = new ClassDefinition(SyntaxFactory.ClassDeclaration(className)
                .WithModifiers(GeneratorUtilities.InternalTokenList));

            // The original delegate type in qualified form, used for Inner and for the parameter
            // of the constructor that builds Outer.
            TypeSyntax type = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(delegateType);
            // The same delegate as the rename visitor emits it, used for Outer and for the other
            // constructor's parameter.
            TypeSyntax renamedType = generator.QualifiedRenameVisitor.Visit(delegateType);

            wrapper.Fields.Add(new MemberDeclarationItem(
                InnerDelegateFieldName,
                GeneratorUtilities
                    .CreateSingleVariableField(type, InnerDelegateFieldName)
                    .WithModifiers(GeneratorUtilities.InternalReadOnlyTokenList)));
            wrapper.Fields.Add(new MemberDeclarationItem(
                OuterDelegateFieldName,
                GeneratorUtilities
                    .CreateSingleVariableField(renamedType, OuterDelegateFieldName)
                    .WithModifiers(GeneratorUtilities.InternalReadOnlyTokenList)));

            wrapper.Constructors.Add(new MemberDeclarationItem(
                className,
                CreateConstructor(className, type, renamedType, "InnerImpl", true)));
            wrapper.Methods.Add(new MemberDeclarationItem(
                "InnerImpl",
                CreateDelegateMethod(generator, delegateType, "InnerImpl", true)));
            wrapper.Constructors.Add(new MemberDeclarationItem(
                className,
                CreateConstructor(className, type, renamedType, "OuterImpl", false)));
            wrapper.Methods.Add(new MemberDeclarationItem(
                "OuterImpl",
                CreateDelegateMethod(generator, delegateType, "OuterImpl", false)));

            wrapper.Methods.Add(new MemberDeclarationItem(
                SetMethodName,
                CreateSetMethod(className, type, renamedType)));
            wrapper.Methods.Add(new MemberDeclarationItem(
                GetMethodName,
                CreateGetMethod(className, type, renamedType)));

            return wrapper;
        }

        /// <summary>
        /// Returns the adapter type and backing field name when the member's delegate type needs an
        /// adapter, or null when no adapter applies.
        /// </summary>
        internal static DelegateWrapperInfo GetWrapperInfo(
            ISymbol fieldOrProperty,
            IGTypeSymbol propertyType,
            string newPropertyName,
            SplitPropertyItem splitPropertyItem,
            TypeBuilder typeBuilder)
        {
            // A member with a split-property item never gets an adapter; null is returned at once.
            if (splitPropertyItem != null)
            {
                return null;
            }

            if (fieldOrProperty.ContainingType.TypeKind == TypeKind.Interface)
            {
                // interfaces don't need wrapping since they are interface all the way up
                return null;
            }

            // Without a type symbol there is nothing to inspect, so no adapter is produced.
            if (propertyType.TypeSymbol == null)
            {
                return null;
            }

            if (!NeedsPropertyWrapper(typeBuilder.Generator, propertyType.TypeSymbol))
            {
                return null;
            }

            // The cast relies on NeedsPropertyWrapper having confirmed a delegate,
            // which is always a named type.
            var wrapperType = GeneratorUtilities.GetNamedType(
                GetPropertyWrapperClassName((INamedTypeSymbol)propertyType.TypeSymbol),
                typeBuilder.DefaultNamespace);

            // The preferred backing field name is an underscore, then newPropertyName passed
            // through ToFirstCharLower, then "Adapter".
            string fieldName = '_' + GeneratorUtilities.ToFirstCharLower(newPropertyName) + "Adapter";
            return new DelegateWrapperInfo(wrapperType, fieldName);
        }

        /// <summary>
        /// Derives the adapter class name from the delegate's simple name and its direct type
        /// arguments. For example, Func&lt;int, string&gt; gives "Func", then "_", then "Int32" and
        /// "String" (their metadata names), then "DelegateAdapter", which is
        /// Func_Int32StringDelegateAdapter. A non-generic EventHandler gives
        /// EventHandlerDelegateAdapter.
        /// </summary>
        internal static string GetPropertyWrapperClassName(INamedTypeSymbol delegateType)
        {
            string className = delegateType.Name;
            if (delegateType.TypeArguments.Length > 0)
            {
                className = className + "_";
                foreach (var typeArg in delegateType.TypeArguments)
                {
                    // Only each argument's simple Name is appended, so a type argument's own type
                    // arguments do not appear; for example, List<int> contributes just "List".
                    className = className + typeArg.Name;
                }
            }

            return className + "DelegateAdapter";
        }

        /// <summary>
        /// True only for delegate types that the generator has type info for, or that have a direct
        /// type argument it has type info for. Null and non-delegate types give false.
        /// </summary>
        internal static bool NeedsPropertyWrapper(ApiGenerator generator, ITypeSymbol propertyType)
        {
            if (propertyType == null || propertyType.TypeKind != TypeKind.Delegate)
            {
                return false;
            }

            // A delegate the generator itself tracks will be emitted under a new name, so an
            // adapter is needed.
            if (generator.GetTypeInfo(propertyType, false) != null)
            {
                return true;
            }

            // The cast holds because delegate types are named types.
            var delegateType = (INamedTypeSymbol)propertyType;
            if (delegateType.TypeArguments.Length > 0)
            {
                // Only direct type arguments are checked; a tracked type nested deeper, as in
                // Func<List<T>>, is not looked for here.
                foreach (var typeArg in delegateType.TypeArguments)
                {
                    if (generator.GetTypeInfo(typeArg, false) != null)
                    {
                        return true;
                    }
                }
            }

            return false;
        }
    }

    /// <summary>
    /// Result of GetWrapperInfo, carrying the adapter's type syntax and the name suggested for the
    /// field that holds the adapter.
    /// </summary>
    internal class DelegateWrapperInfo
    {
        /// <summary>
        /// Type syntax of the adapter class, already resolved to the default namespace.
        /// </summary>
        internal readonly TypeSyntax WrapperType;

        /// <summary>
        /// Suggested backing field name, such as an underscore-prefixed name ending in "Adapter".
        /// </summary>
        internal readonly string PreferredFieldName;

        internal DelegateWrapperInfo(TypeSyntax wrapperType, string preferredFieldName)
        {
            this.WrapperType = wrapperType;
            this.PreferredFieldName = preferredFieldName;
        }
    }
}
