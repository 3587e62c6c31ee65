using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
	internal partial class TypeBuilder : TypeBuilderBase
	{
		/// <summary>
		/// The name of the UnityPortable static constructor methodss to copy to the class definition.
		/// </summary>
		internal const string StaticCtorPartialMethodName = "OnStaticInit";

		/// <summary>
		/// The name of the field for the internal object in the class definition.
		/// </summary>
		internal const string ImplementationFieldName = "_implementation";

		/// <summary>
		/// The name of the property for the internal object in the class definition.
		/// </summary>
		internal const string ImplementationPropertyName = "Implementation";

		/// <summary>
		/// The name of the partial method to use in the class definition for creating the implementation.
		/// </summary>
		internal const string OnCreateImplMethodName = "OnCreateImplementation";

		/// <summary>
		/// The name of the constructor parameter for base classed being passed the internal object.
		/// </summary>
		protected const string ImplementationCtorParameter = "impl";

		public const string WidgetUtilitiesName = "WidgetUtilities";

		internal const string CreateExternalObjectMethodName = "CreateExternalObject";
		internal const string CopyToInternalBaseClassInfoMethodName = "CopyToInternalBaseClassInfo";
		internal const string CopyFromInternalBaseClassInfoMethodName = "CopyFromInternalBaseClassInfo";
		internal const string CopyInternalBaseClassInfoMethodParameter = "other";

		internal const string ExternalObjectRegistrationInitMethodName = "Init";
		const string ConvertFromPublicItemTypeMethodName = "ConvertFrom";
		const string ConvertToPublicItemTypeMethodName = "ConvertTo";

		readonly INamedTypeSymbol IEquatableType;

		readonly NameSyntax ExternalObjectRegistrationClassType;


		public TypeBuilder(ApiGenerator generator)
			: base(generator)
		{
			// Resolves the open generic IEquatable<T>; this yields null if the compilation does
			// not reference it.
			this.IEquatableType = generator.Compilation.GetTypeByMetadataName("System.IEquatable`1");

			// The registration class name is made unique per assembly. It is qualified with the
			// default namespace only when one is set; otherwise the bare name is parsed.
			string classinfoClassName = AttributeUtilities.GetUniqueAssemblyClassName(generator.Compilation.Assembly, this.ExternalObjectRegistrationClassName);
			this.ExternalObjectRegistrationClassType = SyntaxFactory.ParseName(string.IsNullOrEmpty(this.DefaultNamespace) ? classinfoClassName : this.DefaultNamespace + "." + classinfoClassName);
		}

		void AddCopyInternalBaseClassInfoMethods(INamedTypeSymbol symbol, TypeDefinition definition)
		{
			// we only want to create this method at the root of the inheritance hierarchy
			if (this.Generator.GetBaseTypeInfo(symbol) != null || !this.NeedCopyInternalBaseClassInfoMethod(symbol))
				return;
			
			// create statements that will copy the fields and properties from one instance to another.
			var toStatements = new List<StatementSyntax>();
			var fromStatements = new List<StatementSyntax>();
			// Walks every ancestor up to and including System.Object, so members declared at any
			// level of the hierarchy get copied, not only those of the immediate base type.
			for (var baseType = symbol.BaseType; baseType != null; baseType = baseType.BaseType)
			{
				// GetMembers returns only members declared on that type, so a member is not
				// repeated across levels unless a derived type redeclares it with the same name.
				foreach (var member in baseType.GetMembers())
				{
					if (!this.IsCopyInternalBaseClassInfoMember(member))
						continue;

					switch (member.Kind)
					{
						case SymbolKind.Field:
						case SymbolKind.Property:
							// The local names are swapped relative to what they hold: this one
							// reads "this.Member" and the next reads "other.Member". The "to"
							// statements assign other.X = this.X and the "from" statements assign
							// this.X = other.X.
							MemberAccessExpressionSyntax otherMemberAccess = SyntaxFactory.MemberAccessExpression(
								SyntaxKind.SimpleMemberAccessExpression,
								SyntaxFactory.ThisExpression(),
								SyntaxFactory.IdentifierName(member.Name));
							MemberAccessExpressionSyntax thisMemberAccess = SyntaxFactory.MemberAccessExpression(
								SyntaxKind.SimpleMemberAccessExpression,
								SyntaxFactory.IdentifierName(TypeBuilder.CopyInternalBaseClassInfoMethodParameter),
								SyntaxFactory.IdentifierName(member.Name));
							// Assign the field or property to the other object
							toStatements.Add(SyntaxFactory.ExpressionStatement(
								SyntaxFactory.AssignmentExpression(
									SyntaxKind.SimpleAssignmentExpression,
									thisMemberAccess,
									otherMemberAccess)));
							// Assign the other object's field or property to this object
							fromStatements.Add(SyntaxFactory.ExpressionStatement(
								SyntaxFactory.AssignmentExpression(
									SyntaxKind.SimpleAssignmentExpression,
									otherMemberAccess,
									thisMemberAccess)));
							// Other member kinds such as methods and events pass the filter check
							// but produce no statement.
							break;
					}
				}
			}


			// Internal implementation object -- method for copying the object to another object
			var toParameters = GeneratorUtilities.ToParameterList(
				CopyInternalBaseClassInfoMethodParameter,
				SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol));
			var method = SyntaxFactory.MethodDeclaration(
				GeneratorUtilities.Void,
				CopyToInternalBaseClassInfoMethodName)
				.WithModifiers(GeneratorUtilities.InternalTokenList)
				.WithParameterList(toParameters)
				.AddBodyStatements(toStatements.ToArray());
			definition.Methods.Add(new MemberDeclarationItem(CopyToInternalBaseClassInfoMethodName, method));

			// Internal implementation object -- method for copying another object back into this one
			var fromParameters = toParameters;
			var method2 = SyntaxFactory.MethodDeclaration(
				GeneratorUtilities.Void,
				CopyFromInternalBaseClassInfoMethodName)
				.WithModifiers(GeneratorUtilities.InternalTokenList)
				.WithParameterList(fromParameters)
				.AddBodyStatements(fromStatements.ToArray());
			definition.Methods.Add(new MemberDeclarationItem(CopyFromInternalBaseClassInfoMethodName, method2));
		}

		internal virtual void AddFlattenedPropertyChangeStatements(IPropertySymbol property, MemberAccessExpressionSyntax memberAccessExpressionSyntax, List<StatementSyntax> propChangeMethodStatements)
		{
			// Base implementation is empty
		}

		void AddInterfaceBaseTypes(TypeDefinition definition, INamedTypeSymbol symbol)
		{
			// multiple inheritance isn't supported in C#, however runtime classes/interfaces are wrapped as interfaces so multiple inheritance is available there.
			foreach (var type in symbol.Interfaces)
			{
				if (!this.Generator.ShouldIncludeMember(type))
					continue;

				definition.AddBaseType(SyntaxFactory.SimpleBaseType(this.Generator.QualifiedRenameVisitor.Visit(type)));
			}
		}

		private static void AddEqualsAndGetHashCodeOverrides(TypeDefinition definition, NameSyntax publicType, string implementationMember)
		{
			// The Equals parameter reuses the "other" name from the copy methods, so the generated
			// doc comment refers to that name too.
			var method = CreateEqualsOverride(publicType, implementationMember, TypeBuilder.CopyInternalBaseClassInfoMethodParameter).WithLeadingTrivia(
				SyntaxFactory.CarriageReturnLineFeed,
				SyntaxFactory.Trivia(DocumentCommentUtilities.AddReturns(
					DocumentCommentUtilities.AddParam(
						DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Compares the specified object to this object to see if they are equivalent.")),
						CopyInternalBaseClassInfoMethodParameter,
						DocumentCommentUtilities.CreateLiteral("The object to compare")),
					DocumentCommentUtilities.CreateLiteral("True if the objects are equal; otherwise false"))));
			definition.Methods.Add(new MemberDeclarationItem("Equals", method));

			// The hash code is taken from the implementation member rather than the wrapper, so
			// two wrappers around the same internal object hash alike, in step with the Equals
			// override above.
			var method2 = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Int, SyntaxFactory.Identifier("GetHashCode")).WithModifiers(
				GeneratorUtilities.PublicOverrideTokenList).WithBody(SyntaxFactory.Block(
					SyntaxFactory.SingletonList<StatementSyntax>(
						SyntaxFactory.ReturnStatement(
							SyntaxFactory.InvocationExpression(
								SyntaxFactory.MemberAccessExpression(
									SyntaxKind.SimpleMemberAccessExpression,
									GeneratorUtilities.CreateThisOrBaseMemberAccess(
										implementationMember,
										true),
									SyntaxFactory.IdentifierName("GetHashCode"))))))).WithLeadingTrivia(
				SyntaxFactory.CarriageReturnLineFeed,
				SyntaxFactory.Trivia(DocumentCommentUtilities.AddReturns(
					DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Returns the hash code of the object.")),
					DocumentCommentUtilities.CreateLiteral("A hash code for this instance"))));
			definition.Methods.Add(new MemberDeclarationItem("GetHashCode", method2));
		}

		/// <summary>
		/// Adds the primary class constructors for the specified <see cref="TypeDefinition"/>.
		/// </summary>
		protected virtual void AddPrimaryClassConstructors(ClassDefinition definition, INamedTypeSymbol symbol, GeneratorTypeInfo baseTypeInfo, GeneratorTypeInfo typeInfo, NameSyntax internalObjectFullType)
		{
			var implementationField = SyntaxFactory.IdentifierName(ImplementationFieldName);
			// Only the root wrapper, the one with no generated base type, receives the
			// implementation as a constructor argument. A derived wrapper passes null here, and
			// AddPrimaryClassConstructorStatements then skips the field assignment because
			// isBaseConstructor is false.
			var implParameter = (baseTypeInfo == null) ? SyntaxFactory.IdentifierName(ImplementationCtorParameter) : null;
			var statements = new List<StatementSyntax>();
			this.AddPrimaryClassConstructorStatements(statements, symbol, baseTypeInfo == null, implementationField, implParameter);
			var constructor = CreateDefaultPrimaryClassConstructor(symbol, baseTypeInfo, typeInfo, internalObjectFullType, statements.ToArray());
			definition.Constructors.Add(new MemberDeclarationItem(typeInfo.Name, constructor));
		}

		/// <summary>
		/// Adds primary constructor statements for the specified class definition.
		/// </summary>
		protected virtual void AddPrimaryClassConstructorStatements(List<StatementSyntax> statements, INamedTypeSymbol symbol, bool isBaseConstructor, ExpressionSyntax implementationField, ExpressionSyntax implementationFieldValue)
		{
			// The field has to be assigned before the back-reference line below, because that line
			// dereferences the field. Reversing the order would dereference an unassigned field.
			if (isBaseConstructor)
			{
				// Assign the implementation field to the provided object
				statements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(
					implementationField,
					implementationFieldValue)));

				// Register new this pointer
				statements.Add(SyntaxFactory.ExpressionStatement(
					SyntaxFactory.AssignmentExpression(
						SyntaxKind.SimpleAssignmentExpression,
						SyntaxFactory.MemberAccessExpression(
							SyntaxKind.SimpleMemberAccessExpression,
							implementationField,
							SyntaxFactory.IdentifierName(this.ExternalObjectMemberName)),
							SyntaxFactory.ThisExpression())));
			}

			// initialize the flattened properties since the base classes won't do it from the default protected ctor
			foreach (var property in symbol.GetMembers().Where(m => m.Kind == SymbolKind.Property).Cast<IPropertySymbol>().OrderBy(m => m.Name))
			{
				if (!this.Generator.ShouldIncludeMember(property))
					continue;	// skip since this property isn't needed

				if (!this.NeedsSyncFlattenHelperMethodsResolved(property))
					continue;

				// The literal false argument is passed to every generated sync call during
				// construction.
				var syncInvocation = GeneratorUtilities.CreateThisOrBaseMethodInvocation(
					this.Generator.FlattenedPropertyHelper.GetSyncFlattenedMethodName(property),
					true,
					GeneratorUtilities.ToArgumentList(
						GeneratorUtilities.CreateLiteralExpression(false)));

				// Wraps the call in the same conditional-compilation guard as the property, so
				// builds that exclude the property also exclude the call.
				syncInvocation = this.Generator.WithIfDef(property, syncInvocation);
				statements.Add(syncInvocation);
			}
		}

		/// <summary>
		/// Creates the private field member in which to keep the unmanaged implementation of the .NET wrapper.
		/// </summary>
		private static void AddImplementationField(TypeDefinition definition, NameSyntax internalObjectFullType, SyntaxTokenList tokens) 
		{
			var field = GeneratorUtilities.CreateSingleVariableField(
				internalObjectFullType,
				ImplementationFieldName)
				.WithModifiers(tokens);
			definition.Fields.Add(new MemberDeclarationItem(ImplementationFieldName, field));
		}

		/// <summary>
		/// Creates the public property member that returns the unmanaged implementation of the .NET wrapper stored in the private field.
		/// </summary>
		private static void AddImplementationProperty(TypeDefinition definition, NameSyntax internalObjectFullType, StatementSyntax innerPropertyStatement, SyntaxTokenList innerPropertyTokens)
		{
			PropertyDeclarationSyntax innerProperty = SyntaxFactory.PropertyDeclaration(
				internalObjectFullType,
				ImplementationPropertyName)
				.WithModifiers(innerPropertyTokens)
				.WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(
					SyntaxFactory.Block(innerPropertyStatement)));
			definition.Properties.Add(new MemberDeclarationItem(ImplementationPropertyName, innerProperty));
		}

		protected OperatorDeclarationSyntax CreateBinaryImplementationOperatorOverload(IMethodSymbol binaryOperatorSymbol, SyntaxKind operatorToken, SyntaxKind expressionOperator)
		{
			// Assumes a binary operator, so the symbol must have at least two parameters; fewer
			// would throw on indexing.
			IParameterSymbol leftParameter = binaryOperatorSymbol.Parameters[0];
			IParameterSymbol rightParameter = binaryOperatorSymbol.Parameters[1];

			TypeSyntax returnTypeSyntax = this.Generator.QualifiedRenameVisitor.Visit(binaryOperatorSymbol.ReturnType);
			TypeSyntax leftTypeSyntax = this.Generator.QualifiedRenameVisitor.Visit(leftParameter.Type);
			TypeSyntax rightTypeSyntax = this.Generator.QualifiedRenameVisitor.Visit(rightParameter.Type);

			OperatorDeclarationSyntax staticInternalOperatorDeclaration = SyntaxFactory
				.OperatorDeclaration(returnTypeSyntax, SyntaxFactory.Token(operatorToken))
				.WithParameterList(GeneratorUtilities.ToParameterList(
						GeneratorUtilities.ToParameter(leftParameter.Name, leftTypeSyntax),
						GeneratorUtilities.ToParameter(rightParameter.Name, rightTypeSyntax)
					))
				.WithModifiers(GeneratorUtilities.PublicStaticTokenList);

			// Each public operand is converted to its internal type and the operator runs on the
			// internal values. The result is then converted back to the public return type, so for
			// example a == b compares the wrapped objects, not the wrappers.
			ExpressionSyntax leftAssignmentExpression = this.Generator.ConvertToType(leftParameter.Type, SyntaxFactory.IdentifierName(leftParameter.Name), binaryOperatorSymbol.ContainingType, leftParameter);
			ExpressionSyntax rightAssignmentExpression = this.Generator.ConvertToType(rightParameter.Type, SyntaxFactory.IdentifierName(rightParameter.Name), binaryOperatorSymbol.ContainingType, rightParameter);
			BinaryExpressionSyntax comparisonExpression = SyntaxFactory.BinaryExpression(
				expressionOperator,
				leftAssignmentExpression,
				rightAssignmentExpression);

			return staticInternalOperatorDeclaration.WithBody(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(this.Generator.ConvertFromType(
					binaryOperatorSymbol.ReturnType,
					comparisonExpression,
					binaryOperatorSymbol.ContainingType,
					binaryOperatorSymbol))));
		}

		private List<INamedTypeSymbol> _externalRegCtorTypes;
		protected const string CtorImplMethodName = "CtorImpl";
	}
}
