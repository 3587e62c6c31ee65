/*
 * Builds Roslyn syntax for the members of a generated type: a statement that re-raises
 * OnPropertyChanged for the type's own and split properties, method declarations that forward to
 * an implementation member, operator and conversion declarations, and the declaration of an
 * interface. Method and operator declarations get their documentation and attributes from
 * Generator.WithDocumentCommentAndAttributes. They are returned as a MemberDeclarationItem that
 * pairs a member name with the syntax. CreateOperatorItem returns null for operator names it does
 * not handle, and CreateInvokeINPCStatement returns null when it has nothing to raise.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using static Microsoft.CodeAnalysis.CSharp.SyntaxFactory;

namespace Infragistics.ApiGenerator
{
    internal partial class TypeBuilder : TypeBuilderBase
    {
        /// <summary>
        /// Creates an If statement or a Switch Statement or both that will raise 
		/// OnPropertyChanged for the root class and any split properties.
        /// </summary>
        /// <param name="isRootINPCSymbol">
        /// Indicates that the symbol is the class that implements INPC. The root
        /// OnPropertyChanged call should only be generated for that symbol.
        /// </param>
        /// <param name="propertyNameParameter">Name of the property parameter.</param>
        protected StatementSyntax CreateInvokeINPCStatement(INamedTypeSymbol symbol, bool isRootINPCSymbol, string propertyNameParameter)
        {
            // Only included, non-override properties declared on this symbol take part. Ordering
            // by name makes the case sections come out in the same order on every run.
            var splitProperties = symbol.GetMembers().OfType<IPropertySymbol>()
                                      .Where(p => Generator.ShouldIncludeMember(p) && p.IsOverride == false)
                                      .OrderBy(p => p.Name).ToArray();
            // Collects the statements that run when the incoming property name is null or empty.
            // These are sync calls and, for the root type, the OnPropertyChanged("") call.
            var statements = new List<StatementSyntax>();
            SwitchStatementSyntax switchStatement = null;
            if (splitProperties.Length > 0)
            {
                switchStatement = SwitchStatement(IdentifierName(propertyNameParameter));

                // Names of properties that keep their own name and have no split info. They share
                // one case section that passes the incoming name straight through.
                var sections = new List<string>();
                foreach (var p in splitProperties)
                {
                    var memberName = Generator.GetMemberName(p).Identifier.ValueText;
                    var splitPropInfo = Generator.GetSplitPropertyInfo(p);
                    // For example, a property Foo exposed as Foo with no split info joins the
                    // shared section. If Foo is exposed as Bar, it gets its own section: case
                    // "Foo": OnPropertyChanged("Bar"); break;
                    if (p.Name == memberName && splitPropInfo.IsDefaultOrEmpty)
                    {
                        sections.Add(p.Name);
                    }
                    else
                    {
                        SyntaxList<StatementSyntax> sectionStatements;
                        if (splitPropInfo.IsDefaultOrEmpty == false)
                        {
                            sectionStatements = SyntaxFactory.List<StatementSyntax>();

                            // Call the static method to keep the others in sync.
                            //
                            if (NeedsSyncFlattenHelperMethodsResolved(p))
                            {
                                // The sync call, made with the argument false, goes into this case
                                // section and also into the null-or-empty branch. A change
                                // reported under an empty name therefore still resynchronizes the
                                // flattened values.
                                var syncStatement = GeneratorUtilities.CreateThisOrBaseMethodInvocation(
                                    Generator.FlattenedPropertyHelper.GetSyncFlattenedMethodName(p), true,
                                    GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateLiteralExpression(false)));

                                sectionStatements = sectionStatements.Add(syncStatement);
                                statements.Add(syncStatement);
                            }
                            // Adds one OnPropertyChanged call per split info entry, each using
                            // that entry's Name. A property split into entries A and B raises "A"
                            // and then "B".
                            sectionStatements = sectionStatements.AddRange(splitPropInfo.Select(i => GeneratorUtilities.CreateThisOrBaseMethodInvocation(
                                "OnPropertyChanged", true,
                                GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateLiteralExpression(i.Name)))));
                        }
                        else
                        {
                            sectionStatements = SingletonList<StatementSyntax>(
                                GeneratorUtilities.CreateThisOrBaseMethodInvocation(
                                    "OnPropertyChanged", true,
                                    GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateLiteralExpression(memberName))));
                        }

                        // Every section ends with a break because C# does not allow falling
                        // through from one switch section into the next.
                        switchStatement = switchStatement.AddSections(
                            SwitchSection(
                                SingletonList<SwitchLabelSyntax>(
                                    CaseSwitchLabel(GeneratorUtilities.CreateLiteralExpression(p.Name)))
                                ,
                                sectionStatements.Add(BreakStatement())));
                    }
                }

                // section for the default property
                if (sections.Count > 0)
                {
                    // One section with a case label for every collected name. It forwards the
                    // received name unchanged, so these properties need no call of their own.
                    switchStatement = switchStatement.AddSections(
                        SwitchSection(
                            SyntaxFactory.List<SwitchLabelSyntax>(sections.Select(s => CaseSwitchLabel(GeneratorUtilities.CreateLiteralExpression(s)))),
                            SingletonList<StatementSyntax>(
                                GeneratorUtilities.CreateThisOrBaseMethodInvocation(
                                    "OnPropertyChanged", true,
                                    GeneratorUtilities.ToArgumentList(IdentifierName(propertyNameParameter))))
                            .Add(BreakStatement())));
                }
            }

            // Raising OnPropertyChanged("") marks all properties as changed, following the
            // INotifyPropertyChanged convention. Only the root type emits it, so the call is not
            // repeated in derived types.
            if (isRootINPCSymbol)
            {
                statements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("OnPropertyChanged", true,
                    GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateLiteralExpression(""))));
            }

            StatementSyntax unprefixedStatement;
            // Result shapes: with null-or-empty statements, the result is if
            // (string.IsNullOrEmpty(name)) { ... } with the switch as the else block when one
            // exists. With only a switch, the switch is returned. With neither, the result is
            // null. A switch exists only when at least one section was added.
            if (statements.Count > 0)
            {
                // A single statement is used directly as the if body, without a surrounding block.
                StatementSyntax trueStatement = statements.Count == 1 ? statements.First() : Block(statements);
                var stmt = IfStatement(GeneratorUtilities.IsStringNullOrEmpty(IdentifierName(propertyNameParameter)), trueStatement);
                if (switchStatement != null)
                    stmt = stmt.WithElse(ElseClause(Block(switchStatement)));

                unprefixedStatement = stmt;
            }
            else if (switchStatement != null)
            {
                unprefixedStatement = switchStatement;
            }
            else unprefixedStatement = null;

            return unprefixedStatement;
        }


        protected internal virtual MemberDeclarationItem CreateMethodItem(IMethodSymbol symbol)
        {
            // An Equals override of object on a reference type takes a separate path.
            // CreateEqualsOverride builds it from the type's generated name, the implementation
            // member and the name of the first parameter.
            if (symbol.Name == "Equals" && symbol.ContainingType.IsValueType == false && GeneratorUtilities.IsObjectOverride(symbol))
            {
                var virtualMethod = CreateEqualsOverride((IdentifierNameSyntax)IdentifierName(Generator.GetTypeInfo(symbol.ContainingType).Name),
                    // use the 0 index as this could be explicit on the odd chance you have multiple params
                    GetImplementationMember(symbol.ContainingType, symbol.ContainingType),
                    symbol.Parameters[0].Name);
                virtualMethod = Generator.WithDocumentCommentAndAttributes<MethodDeclarationSyntax>(symbol, virtualMethod);
                return new MemberDeclarationItem(symbol.Name, virtualMethod);
            }

            ParameterListSyntax parameterList;
            ArgumentListSyntax invocationArguments;
            SyntaxList<StatementSyntax> setupStatements, cleanupStatements;
            ISet<string> regularParams;
            // Produces the declared parameters, the arguments of the forwarded call, the
            // statements placed before and after that call, and the set of regular parameter
            // names. GetMethodBody uses all of these.
            GetMethodParameters(symbol, out parameterList, out invocationArguments, out setupStatements, out cleanupStatements, out regularParams);

            // The forwarded call targets the member access built for this symbol, with the
            // arguments from GetMethodParameters.
            var invocation = InvocationExpression(CreateMemberAccessExpression(symbol))
                .WithArgumentList(invocationArguments);

            
            TypeSyntax returnType;
            // GetMethodBody wraps the invocation with the setup and cleanup statements. It also
            // reports the return type of the generated method through the out parameter.
            SyntaxList<StatementSyntax> bodyStatements = GetMethodBody(
                symbol, 
                invocation,
                setupStatements, 
                cleanupStatements, 
                regularParams, 
                Generator.QualifiedRenameVisitor, 
                Generator.ConvertFromType, 
                out returnType);

            var modifiers = TypeBuilderBase.GetNewMemberTokens(symbol);
            // When GetActualMemberSymbol returns a symbol other than the one given, the method is
            // emitted below as an explicit interface implementation of that symbol's containing
            // interface.
            var externalMethod = ApiGenerator.GetActualMemberSymbol(symbol);
            string methodName = Generator.GetMemberName(externalMethod).Identifier.ValueText;

            var generatedMethod = MethodDeclaration(returnType, methodName)
                .WithModifiers(modifiers)
                .WithParameterList(parameterList);

            // Interface members are declared with a semicolon and no body. The body statements
            // computed above are not used in that case.
            if (symbol.ContainingType.TypeKind == TypeKind.Interface)
            {
                generatedMethod = generatedMethod.WithSemicolonToken(GeneratorUtilities.Semicolon);
            }
            else
            {
                generatedMethod = generatedMethod.WithBody(Block(bodyStatements));
            }
            
            // If we are generating an explicit call into the external interface, we need to use
            // a name rather than using the explicit interface.
            if (externalMethod != symbol)
            {
                Generator.LogErrorIf(symbol.ContainingType.TypeKind == TypeKind.Interface, symbol, "The method appears to be an explicit implementation of an interface but is itself an interface method?");
                // The explicit interface specifier names the external method's containing type
                // after the qualified rename visitor has processed it.
                generatedMethod = generatedMethod.WithExplicitInterfaceSpecifier(ExplicitInterfaceSpecifier((NameSyntax)Generator.QualifiedRenameVisitor.Visit(externalMethod.ContainingType)));
                // The item name becomes qualified, such as IFoo.Bar, without the global alias.
                // This keeps it apart from a regular method Bar on the same type.
                methodName = GeneratorUtilities.RemoveGlobalAliasQualifier(Generator.QualifiedRenameVisitor.Visit(externalMethod.ContainingType)) + "." + Generator.GetMemberName(externalMethod);
            }

            generatedMethod = Generator.WithDocumentCommentAndAttributes<MethodDeclarationSyntax>(symbol, generatedMethod);

            return new MemberDeclarationItem(methodName, generatedMethod);
        }

        protected internal virtual MemberDeclarationItem CreateOperatorItem(IMethodSymbol symbol)
        {
            MemberDeclarationSyntax memberDecl = null;
            string memberName = null;

            // Dispatches on the operator's metadata name. For names not listed here, memberDecl
            // stays null and the method returns null.
            switch (symbol.Name)
            {
                case "op_Explicit":
                case "op_Implicit":
                    memberDecl = CreateConversion(symbol);

                    var returnType = Generator.UnqualifiedRenameVisitor.Visit(symbol.ReturnType);
                    var paramType = Generator.UnqualifiedRenameVisitor.Visit(symbol.Parameters[0].Type);
                    // The leading space matters once the prefix is removed. For an implicit
                    // conversion from int to Foo, the key becomes "Implicit Foo(int)". This lets
                    // several conversions of the same kind have different names.
                    memberName = string.Format(" {0}({1})", returnType, paramType);
                    break;

                case "op_UnaryPlus":
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.PlusToken, SyntaxKind.UnaryPlusExpression);
                    break;

                case "op_UnaryNegation":
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.MinusToken, SyntaxKind.UnaryMinusExpression);
                    break;

                case "op_LogicalNot":
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.ExclamationToken, SyntaxKind.LogicalNotExpression);
                    break;

                case "op_OnesComplement":
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.TildeToken, SyntaxKind.BitwiseNotExpression);
                    break;

                case "op_Increment":
                    // Increment and decrement are built with the prefix expression kinds.
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.PlusPlusToken, SyntaxKind.PreIncrementExpression);
                    break;

                case "op_Decrement":
                    memberDecl = CreateUnaryImplementationOperatorOverload(symbol, SyntaxKind.MinusMinusToken, SyntaxKind.PreDecrementExpression);
                    break;

                case "op_True":
                case "op_False":
                    // An error is logged and memberDecl stays null, so no item is produced for
                    // these operators.
                    Generator.LogError(symbol, "True and False operators are not currently supported.");
                    break;

                case "op_BitwiseAnd":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.AmpersandToken, SyntaxKind.BitwiseAndExpression);
                    break;

                case "op_BitwiseOr":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.BarToken, SyntaxKind.BitwiseOrExpression);
                    break;

                case "op_Addition":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.PlusToken, SyntaxKind.AddExpression);
                    break;

                case "op_Subtraction":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.MinusToken, SyntaxKind.SubtractExpression);
                    break;

                case "op_Multiply":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.AsteriskToken, SyntaxKind.MultiplyExpression);
                    break;

                case "op_Division":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.SlashToken, SyntaxKind.DivideExpression);
                    break;

                case "op_Modulus":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.PercentToken, SyntaxKind.ModuloExpression);
                    break;

                case "op_ExclusiveOr":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.CaretToken, SyntaxKind.ExclusiveOrExpression);
                    break;

                case "op_LeftShift":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.LessThanLessThanToken, SyntaxKind.LeftShiftExpression);
                    break;

                case "op_RightShift":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.GreaterThanGreaterThanToken, SyntaxKind.RightShiftExpression);
                    break;

                case "op_LessThan":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.LessThanToken, SyntaxKind.LessThanExpression);
                    break;

                case "op_LessThanOrEqual":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.LessThanEqualsToken, SyntaxKind.LessThanOrEqualExpression);
                    break;

                case "op_GreaterThan":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.GreaterThanToken, SyntaxKind.GreaterThanExpression);
                    break;

                case "op_GreaterThanOrEqual":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.GreaterThanEqualsToken, SyntaxKind.GreaterThanOrEqualExpression);
                    break;

                case "op_Equality":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.EqualsEqualsToken, SyntaxKind.EqualsExpression);
                    break;

                case "op_Inequality":
                    memberDecl = CreateBinaryImplementationOperatorOverload(symbol, SyntaxKind.ExclamationEqualsToken, SyntaxKind.NotEqualsExpression);
                    break;
            }

            if (memberDecl != null)
            {
                memberDecl = Generator.WithDocumentCommentAndAttributes(symbol, memberDecl);
                // Substring(3) strips the "op_" prefix, so "op_Addition" becomes "Addition". For
                // operators that are not conversions, memberName is null, and concatenating it
                // adds nothing.
                return new MemberDeclarationItem(symbol.Name.Substring(3) + memberName, memberDecl);
            }

            return null;
        }

        protected virtual InterfaceDefinition CreateInterfaceDefinition(INamedTypeSymbol symbol)
        {
            // The interface is declared public partial, using the generated type name and the
            // public type parameter list.
            InterfaceDeclarationSyntax typeDecl = InterfaceDeclaration(Generator.GetTypeInfo(symbol).Name)
                .WithTypeParameterList(GetPublicTypeParameterList(symbol))
                .WithModifiers(GeneratorUtilities.PublicPartialTokenList);

            SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol);

            // The wrapper is created first so that AddInterfaceBaseTypes can add the base
            // interfaces to it.
            var wrapper = new InterfaceDefinition(typeDecl);

            AddInterfaceBaseTypes(wrapper, symbol);

            return wrapper;
        }
    }
}
