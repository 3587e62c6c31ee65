/*
 * Turns Roslyn symbols for implementation types into syntax for public partial wrapper classes,
 * along with the pieces those wrappers need: forwarding constructors, conversion operators, a
 * constructor helper method, default constructor doc comments and an Equals override.
 * CreateClassDefinition builds the class in one pass. It picks the modifiers and base list, adds
 * enum item converters for collection wrappers and the IWidgetExternalObject implementation,
 * declares the OnCreateImpl partial method, and then adds the implementation field, constructors
 * and implementation property. Names are resolved two ways: Generator.QualifiedRenameVisitor
 * yields public wrapper type names, and SyntaxSymbolVisitor.DefaultWithQualifiers yields fully
 * qualified implementation type names. Whether Generator.GetBaseTypeInfo returns null splits the
 * work: a null result means a root wrapper that owns the implementation field, and a non-null
 * result means a wrapper whose base type is also generated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    internal partial class TypeBuilder : TypeBuilderBase
    {
        /// <summary>
        /// Returns the assembled ClassDefinition; a non-null baseTypeInfo changes the base list,
        /// suppresses the IWidgetExternalObject implementation and implementation field, and makes
        /// the implementation property hide an inherited one.
        /// </summary>
        protected virtual ClassDefinition CreateClassDefinition(INamedTypeSymbol symbol)
        {
            GeneratorTypeInfo baseTypeInfo = Generator.GetBaseTypeInfo(symbol);
            GeneratorTypeInfo typeInfo = Generator.GetTypeInfo(symbol);
            
            // Abstract is checked first because C# forbids combining abstract with sealed, so
            // ShouldSealGeneratedType is consulted only for concrete types.
            SyntaxTokenList tokenList = symbol.IsAbstract ? GeneratorUtilities.PublicAbstractPartialTokenList : 
                (this.ShouldSealGeneratedType(symbol) ? GeneratorUtilities.PublicSealedPartialTokenList : GeneratorUtilities.PublicPartialTokenList);

            ClassDeclarationSyntax classDeclaration = SyntaxFactory.ClassDeclaration(typeInfo.Name)
                .WithTypeParameterList(this.GetPublicTypeParameterList(symbol))
                .WithConstraintClauses(this.GetPublicTypeConstraintClausesList(symbol))
                .WithModifiers(tokenList);

            // Despite its name, this flag is also true for any symbol with base type info, so
            // every wrapper with a generated base derives from the renamed base type instead of
            // object.
            bool isEventArgsClass = baseTypeInfo != null || GeneratorUtilities.IsEventArgsClass(symbol);

            if (isEventArgsClass)
            {
                // for types with a public base type and for event args types, use the base type instead of object.
                classDeclaration = classDeclaration.WithBaseList(
                    GeneratorUtilities.ToBaseList(Generator.QualifiedRenameVisitor.Visit(symbol.BaseType)));
            }

            // Item1 of the pair is a generic symbol whose first type argument is taken as the
            // collection item type; Item2 is used as base type syntax.
            var collectionPair = Generator.GetCollectionType(symbol);

            // WithBaseList replaces rather than appends, so the collection base is applied only
            // when the earlier branch did not already set a base list.
            if (collectionPair != null && !isEventArgsClass)
            {
                classDeclaration = classDeclaration.WithBaseList(
                    GeneratorUtilities.ToBaseList(collectionPair.Item2));
            }

            ClassDefinition result = new ClassDefinition(classDeclaration);
            
            NameSyntax internalObjectPublicType;
            StatementSyntax returnImplStatement;
            SyntaxTokenList returnImplStatementTrivia;

            // The converter helpers below are still generated for collections that took their base
            // from the event-args branch; only the base list depends on isEventArgsClass.
            if (collectionPair != null)
            {
                // The "as" cast yields null for item types that are not named types, such as
                // arrays, and those collections get no converters.
                INamedTypeSymbol itemType = collectionPair.Item1.TypeArguments[0] as INamedTypeSymbol;

                // For enum items, two private static helpers translate between the enums:
                // ConvertFromPublicItemTypeMethodName takes the implementation enum and returns
                // the public one, and ConvertToPublicItemTypeMethodName does the reverse, despite
                // what the names suggest.
                if (itemType != null && itemType.TypeKind == TypeKind.Enum)
                {
                    TypeSyntax itemTypePublicTypeName = Generator.QualifiedRenameVisitor.Visit(itemType);
                    TypeSyntax itemTypeFullImplTypeName = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(itemType);

                    MethodDeclarationSyntax convertFromMethod = SyntaxFactory.MethodDeclaration(itemTypePublicTypeName, ConvertFromPublicItemTypeMethodName)
                            .WithModifiers(GeneratorUtilities.PrivateStaticTokenList)
                            .WithParameterList(GeneratorUtilities.ToParameterList("x", itemTypeFullImplTypeName))
                            .WithBody(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(
                                Generator.ConvertFromType(itemType, SyntaxFactory.IdentifierName("x"), symbol, null))));

                    result.Methods.Add(new MemberDeclarationItem(ConvertFromPublicItemTypeMethodName, convertFromMethod));

                    MethodDeclarationSyntax convertToMethod = SyntaxFactory.MethodDeclaration(itemTypeFullImplTypeName, ConvertToPublicItemTypeMethodName)
                            .WithModifiers(GeneratorUtilities.PrivateStaticTokenList)
                            .WithParameterList(GeneratorUtilities.ToParameterList("x", itemTypePublicTypeName))
                            .WithBody(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(
                                Generator.ConvertToType(itemType, SyntaxFactory.IdentifierName("x"), symbol, null))));

                    result.Methods.Add(new MemberDeclarationItem(ConvertToPublicItemTypeMethodName, convertToMethod));
                }
            }

            // Although named as a public type, this holds the qualified implementation type name;
            // the cast assumes the visitor returns a NameSyntax for a named type.
            internalObjectPublicType = (NameSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol);

            AddInterfaceBaseTypes(result, symbol);

            // Only root wrappers get the IWidgetExternalObject base and its InternalObject member
            // here, and only when the generator does not separate that implementation; the
            // property item is keyed by the explicit interface member name.
            if (baseTypeInfo == null && !Generator.ShouldSeparateIWidgetExternalImplementation)
                {
                    result.AddBaseType(SyntaxFactory.SimpleBaseType(GetIWidgetExternalObjectType(this.IsXamarinFormsBuilder)));
                    result.Properties.Add(
                        new MemberDeclarationItem(
                            "IWidgetExternalObject.InternalObject",
                            SyntaxFactory.List<MemberDeclarationSyntax>(
                                this.CreateIWidgetExternalObjectImpl(symbol, this.IsXamarinFormsBuilder))));
                }

            // The partial hook is declared on every wrapper; CreateDefaultPrimaryClassConstructor
            // appends a call to it as the last statement of the primary constructor.
            result.Methods.Add(new MemberDeclarationItem(
                OnCreateImplMethodName, 
                GeneratorUtilities.CreatePartialMethod(OnCreateImplMethodName, false)));
                            
            // Root wrappers declare the internal readonly implementation field and return it
            // directly; derived wrappers declare no field here and read ImplementationFieldName as
            // a member of their base.
            if (baseTypeInfo == null)
            {
                this.AddImplementationField(result, internalObjectPublicType, GeneratorUtilities.InternalReadOnlyTokenList);
                
                returnImplStatement = SyntaxFactory.ReturnStatement(SyntaxFactory.IdentifierName(ImplementationFieldName));
                returnImplStatementTrivia = GeneratorUtilities.InternalTokenList;
            }
            else
            {
                // Produces a return statement that casts the field first to object and then to
                // this type's implementation type. The cast through object makes the conversion a
                // runtime check whatever static type the field has.
                returnImplStatement = SyntaxFactory.ReturnStatement(
                SyntaxFactory.CastExpression(
                    internalObjectPublicType,
                    SyntaxFactory.CastExpression(SyntaxFactory.IdentifierName("object"),
                    SyntaxFactory.IdentifierName(ImplementationFieldName))));

                // "new" is added because a property with the same name is declared on the
                // generated base wrapper.
                returnImplStatementTrivia = GeneratorUtilities.InternalTokenList.Add(
                    SyntaxFactory.Token(SyntaxKind.NewKeyword));
            }

            // Constructors are added before the implementation property, and both receive the
            // qualified implementation type name.
            AddPrimaryClassConstructors(result, symbol, baseTypeInfo, typeInfo, internalObjectPublicType);

            this.AddImplementationProperty(result, internalObjectPublicType, returnImplStatement, returnImplStatementTrivia);

            return result;
        }
        
        /// <summary>
        /// Returns null for constructors that must not be emitted, so callers have to skip null
        /// items: parameterless value-type constructors, constructors of abstract types, and
        /// constructors with ref or out parameters (the last case is also logged).
        /// </summary>
        protected internal virtual MemberDeclarationItem CreateConstructor(IMethodSymbol symbol)
        {
            if (symbol.ContainingType.IsValueType && !symbol.Parameters.Any())
            {
                // skip default ctor for value types since it isn't allowed, and we already provide one
                return null;
            }
            
            if (symbol.ContainingType.IsAbstract)
            {
                return null;
            }
            
            string containingType = Generator.GetTypeInfo(symbol.ContainingType).Name;

            TypeSyntax implementationType = (TypeSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol.ContainingType);

            ParameterListSyntax originalParameters;
            ArgumentListSyntax originalArgument;
            SyntaxList<StatementSyntax> refParameters;
            SyntaxList<StatementSyntax> outParameters;
            System.Collections.Generic.ISet<string> modifiedParameterNames;

            // GetMethodParameters fills the public parameter list, the arguments forwarded to the
            // implementation, and the statements needed for ref and out parameters, which are only
            // used here to reject the constructor.
            this.GetMethodParameters(symbol, out originalParameters, out originalArgument, out refParameters, out outParameters, out modifiedParameterNames);

            if (refParameters.Count > 0 || outParameters.Count > 0)
            {
                Generator.LogError(symbol, "Cannot currently handle ctor with ref/out parameter.");
                return null;
            }

            // The wrapper constructor chains to the internal constructor that takes an
            // implementation object. For an implementation constructor Foo(int a), the result is
            // Foo(int a) : this(new Impl.Foo(a)) { }, with an empty body.
            var originalArguments = GeneratorUtilities.ToArgumentList(
                SyntaxFactory.ObjectCreationExpression(implementationType).WithArgumentList(
                    originalArgument));

            var ctor = SyntaxFactory.ConstructorDeclaration(containingType)
                .WithModifiers(GeneratorUtilities.GetModifierTokenLists(symbol))
                .WithInitializer(SyntaxFactory.ConstructorInitializer(
                    SyntaxKind.ThisConstructorInitializer, originalArguments))
                .WithParameterList(originalParameters)
                .WithBody(SyntaxFactory.Block());

            // Doc comments and attributes are copied only for public constructors, and the other
            // constructors are emitted without them.
            if (GeneratorUtilities.IsPublic(symbol))
            {
                // for the public constructor we add docs/attributes, and for the internal one we don't.
                ctor = Generator.WithDocumentCommentAndAttributes(symbol, ctor);

                // HasStructuredTrivia is false when WithDocumentCommentAndAttributes attached no
                // doc comment, and only then is the default summary added.
                if (!ctor.HasStructuredTrivia && Generator.IncludeDefaultCtorComment)
                {
                    // if we don't have doc comments, add the default comment "initializes a new ..."
                    ctor = ctor.WithLeadingTrivia(TypeBuilder.CreateDefaultConstructorTrivia(containingType));
                }
            }

            // InitializeConstructor runs last, so it sees the constructor with its docs and
            // attributes already applied.
            ctor = this.InitializeConstructor(symbol, ctor);

            // The item is named after the containing type rather than the constructor signature.
            return new MemberDeclarationItem(containingType, ctor);
        }
        
        /// <summary>
        /// Emits a public static operator on the wrapper. It converts the argument to its
        /// implementation type, stores the implementation result in a local, and converts that
        /// local back to the public return type.
        /// </summary>
        protected ConversionOperatorDeclarationSyntax CreateConversion(IMethodSymbol conversionSymbol)
        {
            // Roslyn names user-defined conversions op_Explicit or op_Implicit, so any other name
            // is treated as implicit.
            bool isExplicit = conversionSymbol.Name == "op_Explicit";
            // A C# conversion operator always has exactly one parameter, so index 0 is the value
            // being converted.
            IParameterSymbol parameterSymbol = conversionSymbol.Parameters[0];
            TypeSyntax publicConvertType = Generator.QualifiedRenameVisitor.Visit(conversionSymbol.ReturnType);
            TypeSyntax publicConvertParamType = Generator.QualifiedRenameVisitor.Visit(parameterSymbol.Type);

            ConversionOperatorDeclarationSyntax conversion = SyntaxFactory.ConversionOperatorDeclaration(
                SyntaxFactory.Token(isExplicit ? SyntaxKind.ExplicitKeyword : SyntaxKind.ImplicitKeyword),
                publicConvertType)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    parameterSymbol.Name, publicConvertParamType))
                .WithModifiers(GeneratorUtilities.PublicStaticTokenList);

            // Converts the public argument into the implementation representation, so the
            // implementation type's own conversion is what the generated cast applies.
            ExpressionSyntax convertMethodInvocation = Generator.ConvertToType(parameterSymbol.Type,
                SyntaxFactory.IdentifierName(parameterSymbol.Name),
                conversionSymbol.ContainingType,
                parameterSymbol);
            
            // The local's name is derived from "temp" and kept distinct from the parameter name,
            // so the declaration cannot collide with the parameter.
            string tempVariableName = TypeBuilderBase.GetTempLocalVariable(
                new HashSet<string> { parameterSymbol.Name },
                "temp"
                );

            TypeSyntax internalConvertType = (TypeSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(conversionSymbol.ReturnType);
            // Explicit operators need the cast written out; implicit ones rely on the
            // implementation's implicit conversion during assignment. Example body for explicit A
            // to B: ImplB temp = (ImplB)convertedA; return convertFrom(temp);
            ExpressionSyntax localVariableInitializer = 
                isExplicit ? SyntaxFactory.CastExpression(
                         internalConvertType, convertMethodInvocation) : convertMethodInvocation;

            VariableDeclarationSyntax localVariableDecl = SyntaxFactory.VariableDeclaration(internalConvertType)
                .WithVariables(
                    SyntaxFactory.SingletonSeparatedList(
                        SyntaxFactory.VariableDeclarator(tempVariableName)
                            .WithInitializer(
                                SyntaxFactory.EqualsValueClause(
                                    localVariableInitializer)
                                )));
            
            return conversion.WithBody(
                SyntaxFactory.Block(
                    SyntaxFactory.LocalDeclarationStatement(localVariableDecl),
                    SyntaxFactory.ReturnStatement(
                        Generator.ConvertFromType(conversionSymbol.ReturnType,
                            SyntaxFactory.IdentifierName(tempVariableName),
                            conversionSymbol.ContainingType,
                            conversionSymbol)
                        )));
        }

        /// <summary>
        /// Builds the private void helper with a ref implMember parameter and an implValue
        /// parameter, both typed as the implementation type; its statements come from
        /// AddPrimaryClassConstructorStatements with the flag set to true.
        /// </summary>
        protected MethodDeclarationSyntax CreateCtorImplMethod(INamedTypeSymbol symbol)
        {
            var statements = new List<StatementSyntax>();
            AddPrimaryClassConstructorStatements(statements, symbol, true, SyntaxFactory.IdentifierName("implMember"), SyntaxFactory.IdentifierName("implValue"));

            TypeSyntax implementationType = (TypeSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol);

            MethodDeclarationSyntax methodSyntax = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, CtorImplMethodName)
                .WithModifiers(GeneratorUtilities.PrivateTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    GeneratorUtilities.ToParameter("implMember", implementationType).WithModifiers(GeneratorUtilities.RefTokenList),
                    GeneratorUtilities.ToParameter("implValue", implementationType)))
                .WithBody(SyntaxFactory.Block(statements.ToArray()));

            return methodSyntax;
        }

        /// <summary>
        /// Builds the summary text "Initializes a new &lt;see cref="className"/&gt;." as a
        /// single-line documentation comment.
        /// </summary>
        internal static Microsoft.CodeAnalysis.CSharp.Syntax.DocumentationCommentTriviaSyntax CreateDefaultConstructorTriviaImpl(string className)
        {
            return DocumentCommentUtilities.CreateSingleLineComment(
                    DocumentCommentUtilities.CreateLiteral("Initializes a new "),
                    DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(className))),
                    DocumentCommentUtilities.CreateLiteral("."));
        }

        internal static SyntaxTrivia[] CreateDefaultConstructorTrivia(string className)
        {
            return TypeBuilder.CreateDefaultConstructorTrivia(TypeBuilder.CreateDefaultConstructorTriviaImpl(className));
        }

        /// <summary>
        /// The leading line break keeps the doc comment on its own line above the constructor
        /// instead of following whatever precedes it.
        /// </summary>
        internal static SyntaxTrivia[] CreateDefaultConstructorTrivia(DocumentationCommentTriviaSyntax trivia)
        {
            return new SyntaxTrivia[]
                {
                    SyntaxFactory.CarriageReturnLineFeed,
                    SyntaxFactory.Trivia(trivia)
                };
        }

        /// <summary>
        /// Builds the internal constructor that receives the implementation object.
        /// InitializePrimaryClassConstructor runs first, told whether this is a root wrapper; the
        /// caller's statements follow, and the OnCreateImpl call comes last so the hook sees a
        /// fully initialized wrapper.
        /// </summary>
        protected ConstructorDeclarationSyntax CreateDefaultPrimaryClassConstructor(
            INamedTypeSymbol symbol,
            GeneratorTypeInfo baseTypeInfo,
            GeneratorTypeInfo typeInfo,
            NameSyntax internalObjectFullType,
            params StatementSyntax[] ctorStatements)
        {
            ConstructorDeclarationSyntax result = SyntaxFactory.ConstructorDeclaration(typeInfo.Name)
                .WithParameterList(GeneratorUtilities.ToParameterList(ImplementationCtorParameter, internalObjectFullType))
                .WithModifiers(GeneratorUtilities.InternalTokenList)
                .WithBody(SyntaxFactory.Block());

            result = this.InitializePrimaryClassConstructor(result, symbol, baseTypeInfo == null, SyntaxFactory.IdentifierName(ImplementationCtorParameter));
            result = result.AddBodyStatements(ctorStatements);

            // add call to partial method in ctor for users to hook to plug in behavior.
            result = result.AddBodyStatements(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnCreateImplMethodName, true, null));

            return result;
        }

        /// <summary>
        /// Generated Equals returns true only when the other object is the same public wrapper type
        /// and its implementation member equals this instance's implementation member. A null
        /// argument fails the "is" test and returns false, and the cast is evaluated only after
        /// that test passes.
        /// </summary>
        private static MethodDeclarationSyntax CreateEqualsOverride(NameSyntax publicType, string implementationMember, string otherParamName)
        {
            return SyntaxFactory.MethodDeclaration(GeneratorUtilities.Bool, "Equals")
                .WithModifiers(GeneratorUtilities.PublicOverrideTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(otherParamName, GeneratorUtilities.Object))
                .WithBody(SyntaxFactory.Block(
                    SyntaxFactory.ReturnStatement(
                        SyntaxFactory.BinaryExpression(SyntaxKind.LogicalAndExpression,
                        SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression,
                        SyntaxFactory.IdentifierName(otherParamName),
                        publicType),
                        SyntaxFactory.InvocationExpression(
                                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                                SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                                SyntaxFactory.ParenthesizedExpression(
                                    SyntaxFactory.CastExpression(publicType, SyntaxFactory.IdentifierName(otherParamName))),
                                SyntaxFactory.IdentifierName(implementationMember)),
                                SyntaxFactory.IdentifierName("Equals")))
                            .WithArgumentList(GeneratorUtilities.ToArgumentList(GeneratorUtilities.CreateThisOrBaseMemberAccess(implementationMember, true)))))));
            
        }
    }
}
