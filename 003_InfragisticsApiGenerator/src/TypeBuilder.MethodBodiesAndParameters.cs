/*
 * Builds Roslyn syntax for a generated class that wraps an external object: forwarding method
 * bodies, parameter and argument lists, generic constraint clauses, static constructor statements
 * and base constructor initializers. GetMethodParameters turns a method's parameters into
 * public-facing parameters and external-call arguments, and emits temporaries for converted
 * ref/out values; its statement lists and local-name set match the inputs of GetMethodBody, which
 * wraps the invocation between them. Type conversions in both directions are passed in as
 * delegates, so the static overloads can run with converters other than the Generator's. Several
 * virtual members return neutral defaults for derived builders to override.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Editing;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Generates the syntax for classes.
    /// </summary>
    partial class TypeBuilder : TypeBuilderBase
    {
        #region GetCreateExternalObjectMethodBody

        /// <summary>
        /// Produces a single statement of the form `return new Wrapper(this);`, with the current
        /// instance as the only constructor argument.
        /// </summary>
        protected virtual BlockSyntax GetCreateExternalObjectMethodBody(TypeSyntax wrapperType, INamedTypeSymbol symbol)
        {
            return SyntaxFactory.Block(
                        SyntaxFactory.ReturnStatement(
                            SyntaxFactory.ObjectCreationExpression(wrapperType)
                                .WithArgumentList(
                                    GeneratorUtilities.ToArgumentList(SyntaxFactory.ThisExpression()))));
        }

        #endregion //GetCreateExternalObjectMethodBody

        #region GetImplementationMember

        internal static string GetImplementationMember(ITypeSymbol symbol, ITypeSymbol invokingSymbol)
        {
            // The field name is chosen only when the type is a value type and is the same type as
            // the invoking one; a class, or a struct reached from another type, goes through the
            // property.
            return symbol.IsValueType && symbol.Equals(invokingSymbol) ? TypeBuilder.ImplementationFieldName : TypeBuilder.ImplementationPropertyName;
        }

        #endregion //GetImplementationMember

        #region GetLowestBaseTypeForMembers

        private INamedTypeSymbol GetLowestBaseTypeForMembers(INamedTypeSymbol symbol)
        {
            // Roslyn's BaseType is null for interfaces and System.Object, so callers can get null
            // here.
            return symbol.BaseType;
        }

        #endregion //GetLowestBaseTypeForMembers

        #region GetMethodBody

        /// <summary>
        /// Void methods add the call as a bare statement after the preceding statements; other
        /// methods end with a return of the converted call result. Example for one converted ref
        /// parameter: preceding `T _x = conv(x);`, then `var result = conv(Call(ref _x));`, then
        /// following `x = back(_x);` and `return result;`.
        /// </summary>
        internal static SyntaxList<StatementSyntax> GetMethodBody(IMethodSymbol symbol,
            ExpressionSyntax invokeExpression,
            SyntaxList<StatementSyntax> precedingStatements,
            SyntaxList<StatementSyntax> followingStatements,
            ISet<string> localVariables,
            SyntaxSymbolVisitor returnTypeQualifiedRenameVisitor,
            Func<ITypeSymbol,ExpressionSyntax,INamedTypeSymbol, ISymbol,ExpressionSyntax> returnTypeConversion,
            out TypeSyntax returnType)
        {
            if (symbol.ReturnsVoid)
            {
                returnType = GeneratorUtilities.Void;
                precedingStatements = precedingStatements.Add(SyntaxFactory.ExpressionStatement(invokeExpression));
            }
            else
            {
                // The declared return type uses the renamed public type, while
                // returnTypeConversion maps the external value into it.
                returnType = returnTypeQualifiedRenameVisitor.Visit(symbol.ReturnType);

                var returnExpression = returnTypeConversion(symbol.ReturnType, invokeExpression, symbol.ContainingType, symbol);

                // Without this temp the call would sit inside the final return, after the
                // write-back statements, so those write-backs would read the temporaries before
                // the call had filled them.
                if (precedingStatements.Count > 0)
                {
                    // The name is derived from "result" and checked against the names already in
                    // localVariables.
                    var resultVarName = GetTempLocalVariable(localVariables, "result");
                    var declaratorResult = SyntaxFactory.VariableDeclarator(resultVarName).WithInitializer(SyntaxFactory.EqualsValueClause(returnExpression));

                    precedingStatements = precedingStatements.Add(SyntaxFactory.LocalDeclarationStatement(SyntaxFactory.VariableDeclaration(GeneratorUtilities.Var, SyntaxFactory.SingletonSeparatedList(declaratorResult))));

                    returnExpression = SyntaxFactory.IdentifierName(resultVarName);
                }

                followingStatements = followingStatements.Add(SyntaxFactory.ReturnStatement(returnExpression));
            }

            // Final order is preceding declarations and the call or result capture, then
            // write-backs, then the return.
            return precedingStatements.AddRange(followingStatements);
        }

        #endregion //GetMethodBody

        #region GetMethodParameters

        /// <summary>
        /// Binds the static overload to this builder's Generator services; copyDefaultValues keeps
        /// its default of true.
        /// </summary>
        private void GetMethodParameters(IMethodSymbol symbol, 
            out ParameterListSyntax outerParameters, 
            out ArgumentListSyntax innerArguments,
            out SyntaxList<StatementSyntax> precedingStatements,
            out SyntaxList<StatementSyntax> followingStatements,
            out ISet<string> localVariableNames )
        {
            TypeBuilder.GetMethodParameters(symbol, 
                Generator.QualifiedRenameVisitor,
                Generator.SyntaxGenerator,
                Generator.ConvertToType,
                Generator.ConvertFromType, 
                out outerParameters, 
                out innerArguments, 
                out precedingStatements,
                out followingStatements,
                out localVariableNames);
        }

        /// <summary>
        /// Builds, in one pass over the parameters, the outer declaration list and the inner
        /// argument list in the same order, so argument n always corresponds to parameter n.
        /// </summary>
        internal static void GetMethodParameters(IMethodSymbol symbol,
            SyntaxSymbolVisitor qualifiedRenameVisitor,
            SyntaxGenerator syntaxGenerator,
            Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax> convertToType,
            Func<ITypeSymbol, ExpressionSyntax, INamedTypeSymbol, ISymbol, ExpressionSyntax> convertFromType,
            out ParameterListSyntax outerParameters,
            out ArgumentListSyntax innerArguments,
            out SyntaxList<StatementSyntax> precedingStatements,
            out SyntaxList<StatementSyntax> followingStatements,
            out ISet<string> localVariableNames, bool copyDefaultValues = true)
        {
            outerParameters = SyntaxFactory.ParameterList();
            innerArguments = SyntaxFactory.ArgumentList();
            precedingStatements = followingStatements = SyntaxFactory.List<StatementSyntax>();
            // Stays null unless some by-reference parameter needs a temporary, so callers can
            // receive null here.
            localVariableNames = null;

            foreach (var param in symbol.Parameters)
            {
                // The outer parameter keeps the original name but takes the renamed public type.
                var outerParam = GeneratorUtilities.ToParameter(param.Name, qualifiedRenameVisitor.Visit(param.Type));
                var innerIdentifier = SyntaxFactory.IdentifierName(param.Name);
                // When no conversion is needed the converter is expected to hand back
                // innerIdentifier itself; the reference comparison further down depends on that.
                var passedExpression = convertToType(param.Type, innerIdentifier, symbol.ContainingType, param);
                
                if (copyDefaultValues && param.HasExplicitDefaultValue)
                {
                    // The default is rebuilt as a literal from the constant value through
                    // SyntaxGenerator.
                    ExpressionSyntax defaultValue = (ExpressionSyntax)syntaxGenerator.LiteralExpression(param.ExplicitDefaultValue);

                    // For enum parameters Roslyn reports the underlying numeric constant, so the
                    // literal is cast to the renamed enum type, giving for example `(Color)2`
                    // instead of a bare `2`.
                    if (param.Type.TypeKind == TypeKind.Enum)
                        defaultValue = SyntaxFactory.CastExpression(qualifiedRenameVisitor.Visit(param.Type), defaultValue);

                    outerParam = outerParam.WithDefault(SyntaxFactory.EqualsValueClause(defaultValue));
                }

                if (param.IsParams)
                {
                    // A params array stays params on the public side so callers can still pass
                    // loose arguments.
                    outerParam = outerParam.AddModifiers(SyntaxFactory.Token(SyntaxKind.ParamsKeyword));
                }

                var passingToken = GeneratorUtilities.ToToken(param.RefKind);

                if (param.RefKind != RefKind.None)
                {
                    // The same ref/out token is added to the outer parameter here and to the inner
                    // argument below, keeping both sides consistent.
                    outerParam = outerParam.AddModifiers(passingToken);

                    if (passedExpression != innerIdentifier) //if either of the two wrapping functions returned something that wasn't the original value, then we need to convert it back to a variable we can pass to the external method
                    {
                        if (localVariableNames == null)
                            localVariableNames = new HashSet<string>(symbol.Parameters.Select( s => s.Name).ToArray());

                        var varName = GetTempLocalVariable(localVariableNames, "_" + param.Name);


                        VariableDeclaratorSyntax declaratorResult = SyntaxFactory.VariableDeclarator(varName);
                        // Only ref temps start with the converted incoming value; other kinds are
                        // declared without an initializer.
                        if (param.RefKind == RefKind.Ref)
                            declaratorResult = declaratorResult.WithInitializer(SyntaxFactory.EqualsValueClause(passedExpression));

                        // The temporary is typed with the external type via the default qualifying
                        // visitor, not the renamed public type, because it is what gets passed to
                        // the external call.
                        precedingStatements = precedingStatements.Add(SyntaxFactory.LocalDeclarationStatement(SyntaxFactory.VariableDeclaration(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(param.Type), SyntaxFactory.SingletonSeparatedList(declaratorResult))));
                        // After the call, the temporary is converted back with convertFromType and
                        // assigned to the public parameter, so the caller sees the updated value.
                        followingStatements = followingStatements.Add(
                            SyntaxFactory.ExpressionStatement(
                                SyntaxFactory.AssignmentExpression(
                                    SyntaxKind.SimpleAssignmentExpression,
                                    innerIdentifier,
                                    convertFromType(param.Type, SyntaxFactory.IdentifierName(varName), symbol.ContainingType, param))));

                        // From here the argument refers to the temporary, which is a variable and
                        // can legally be passed by reference.
                        passedExpression = SyntaxFactory.IdentifierName(varName);
                    }
                }
                var innerParam = SyntaxFactory.Argument(passedExpression).WithRefOrOutKeyword(passingToken);

                outerParameters = outerParameters.AddParameters(outerParam);
                innerArguments = innerArguments.AddArguments(innerParam);
            }
            
        }



        #endregion //GetMethodParameters

        #region GetOnEventChangedViewModelMethodName
        protected virtual string GetOnEventChangedViewModelMethodName(IEventSymbol symbol)
        {
            // Default has no method name; derived builders can supply one.
            return null;
        }
        #endregion //GetOnEventChangedViewModelMethodName

        #region GetPublicTypeConstraintClausesList

        /// <summary>
        /// Yields an empty list for a null or non-generic type; otherwise one clause per type
        /// parameter that carries at least one constraint.
        /// </summary>
        protected SyntaxList<TypeParameterConstraintClauseSyntax> GetPublicTypeConstraintClausesList(INamedTypeSymbol symbol)
        {

            if (symbol != null && symbol.TypeParameters.Length > 0)
            {
                var rval = new List<TypeParameterConstraintClauseSyntax>();

                foreach (var param in symbol.TypeParameters)
                {
                    var constraintClause = SyntaxFactory.TypeParameterConstraintClause(SyntaxFactory.IdentifierName(param.Name));

                    // Constraints are appended as struct, class, types, then new(), matching C#'s
                    // rule that struct/class comes first and new() comes last.
                    if (param.HasValueTypeConstraint)
                    {
                        constraintClause = constraintClause.AddConstraints(
                            SyntaxFactory.ClassOrStructConstraint(SyntaxKind.StructConstraint));
                    }

                    if (param.HasReferenceTypeConstraint)
                    {
                        constraintClause = constraintClause.AddConstraints(
                            SyntaxFactory.ClassOrStructConstraint(SyntaxKind.ClassConstraint));
                    }

                    foreach (var type in param.ConstraintTypes)
                    {
                        // Constraint types are rewritten to their public renamed names so the
                        // clause refers to generated types.
                        var constraintTypeString = this.Generator.QualifiedRenameVisitor.Visit(type);
                        constraintClause = constraintClause.AddConstraints(
                            SyntaxFactory.TypeConstraint(constraintTypeString));
                    }

                    if (param.HasConstructorConstraint)
                    {
                        constraintClause = constraintClause.AddConstraints(
                           SyntaxFactory.ConstructorConstraint());
                    }

                    // A type parameter with no constraints is skipped, because an empty `where T
                    // :` clause is not valid C#.
                    if (constraintClause.Constraints.Count > 0)
                        rval.Add(constraintClause);
                }
                return SyntaxFactory.List(rval);
            }

            return SyntaxFactory.List<TypeParameterConstraintClauseSyntax>();
        }

        #endregion  GetPublicTypeConstraintClausesList

        #region GetStaticCtorStatements

        internal virtual void GetStaticCtorStatements(INamedTypeSymbol symbol, List<StatementSyntax> statements)
        {
            // Only types for which the Generator reports no base type info get these two
            // statements: a call to the registration init method, then a call to the partial
            // static-constructor method.
            if (Generator.GetBaseTypeInfo(symbol) == null)
            {
                statements.Add(GeneratorUtilities.ToStatement(GeneratorUtilities.CreateMethodInvocation(ExternalObjectRegistrationInitMethodName, ExternalObjectRegistrationClassType)));
                statements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateInvocationExpression(SyntaxFactory.IdentifierName(StaticCtorPartialMethodName))));
            }
        } //GetStaticCtorStatements

        #endregion //GetStaticCtorStatements

        #region InitializeConstructor

        protected virtual ConstructorDeclarationSyntax InitializeConstructor(IMethodSymbol symbol, ConstructorDeclarationSyntax ctor)
        {
            // Default leaves the constructor unchanged.
            return ctor;
        }

        #endregion

        #region InitializePrimaryClassConstructor

        /// <summary>
        /// A non-base constructor always chains to `base(implementation)`. A base constructor
        /// chains only when the Generator reports a collection type: with a concrete item type that
        /// has type info it passes an AdapterNotifyCollection built from the implementation and two
        /// item converters; otherwise it passes the implementation alone.
        /// </summary>
        protected virtual ConstructorDeclarationSyntax InitializePrimaryClassConstructor(ConstructorDeclarationSyntax ctor, INamedTypeSymbol symbol, bool isBaseConstructor, ExpressionSyntax implementationExpressionForBody)
        {
            if (isBaseConstructor)
            {
                var collectionType = this.Generator.GetCollectionType(symbol);

                if (collectionType != null &&
                    collectionType.Item1.TypeArguments[0].Kind != SymbolKind.TypeParameter &&
                    this.Generator.GetTypeInfo(collectionType.Item1.TypeArguments[0], false) != null)
                {
                    var itemSymbol = (INamedTypeSymbol)collectionType.Item1.TypeArguments[0];
                    var qualifiedItemTypeName = this.Generator.QualifiedRenameVisitor.Visit(itemSymbol);
                    var defaultItemTypeName = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(itemSymbol);

                    ExpressionSyntax convertFromLambda = null;
                    ExpressionSyntax convertToLambda = null;

                    // Enum items use the named conversion methods as method groups; other items
                    // get lambdas like `zz => convert(zz)` built from the Generator's converters.
                    if (itemSymbol.TypeKind == TypeKind.Enum)
                    {
                        convertFromLambda = SyntaxFactory.IdentifierName(ConvertFromPublicItemTypeMethodName);
                        convertToLambda = SyntaxFactory.IdentifierName(ConvertToPublicItemTypeMethodName);
                    }
                    else
                    {
                        convertFromLambda = SyntaxFactory.ParenthesizedLambdaExpression(this.Generator.ConvertFromType(itemSymbol, SyntaxFactory.IdentifierName("zz"), symbol, null)).WithParameterList(GeneratorUtilities.ToParameterList("zz"));
                        convertToLambda = SyntaxFactory.ParenthesizedLambdaExpression(this.Generator.ConvertToType(itemSymbol, SyntaxFactory.IdentifierName("zz"), symbol, null)).WithParameterList(GeneratorUtilities.ToParameterList("zz"));
                    }

                    // The collection type is generic over both the public and the external item
                    // type names, and receives the implementation plus the from and to converters.
                    ctor = ctor.WithInitializer(SyntaxFactory.ConstructorInitializer(SyntaxKind.BaseConstructorInitializer,
                    GeneratorUtilities.ToArgumentList(
                        SyntaxFactory.ObjectCreationExpression(
                            GeneratorUtilities.GetNamedType("AdapterNotifyCollection", this.Generator.AdapterNotifyCollectionNamespace, qualifiedItemTypeName, defaultItemTypeName)).WithArgumentList(
                                GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(ImplementationCtorParameter), convertFromLambda, convertToLambda)))));


                }
                else if (collectionType != null)
                {
                    // A collection whose item is a type parameter or has no type info chains with
                    // the implementation only, without item conversion.
                    ctor = ctor.WithInitializer(SyntaxFactory.ConstructorInitializer(SyntaxKind.BaseConstructorInitializer,
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.IdentifierName(ImplementationCtorParameter))));
                }
            }
            else
            {
                ctor = ctor.WithInitializer(SyntaxFactory.ConstructorInitializer(SyntaxKind.BaseConstructorInitializer,
                    GeneratorUtilities.ToArgumentList(
                        SyntaxFactory.IdentifierName(ImplementationCtorParameter))));
            }

            // A base constructor with no collection type reaches here with no initializer added.
            return ctor;
        }

        #endregion //InitializePrimaryClassConstructor
    }
}
