/*
 * Builds Roslyn syntax for wrapper types and properties that stand in front of symbols from a
 * source compilation. CreateTypes switches on the symbol's TypeKind. Enums and delegates are
 * rewritten from their declaring syntax and added directly; classes, structs and interfaces get a
 * TypeDefinition that is initialized, sorted, rendered, wrapped in the symbol's ifdef and handed
 * to the CompilationBuilder, optionally with internal and external partial types. Properties go
 * from CreatePropertyItems to CreatePropertyItem, once or per split entry, and each call yields
 * one MemberDeclarationItem. That item holds the accessor helpers, the property or indexer
 * declaration, and optional ShouldSerialize and Reset methods.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Infragistics.ApiGenerator
{
	internal partial class TypeBuilder : TypeBuilderBase
	{
		/// <summary>
		/// Returns null after logging an error when the property has no getter or its getter is
		/// excluded, and callers drop null results. Otherwise it returns one item named after the
		/// (possibly interface-qualified) property name, whose member list holds every declaration
		/// generated for this property.
		/// </summary>
		protected internal virtual MemberDeclarationItem CreatePropertyItem(IPropertySymbol symbol, string newPropertyName, SplitPropertyItem splitPropertyItem, DocumentationCommentTriviaSyntax splitPropertyDocComment)
		{
			if (symbol.GetMethod == null)
			{
				this.Generator.LogError(symbol, "Write-only properties are not currently supported.");
				return null;
			}

			if (!Generator.ShouldIncludeMember(symbol.GetMethod))
			{
				this.Generator.LogError(symbol, "We're trying to generate a property for this property but it appears that the getter is to be excluded.");
				return null;
			}

			// Despite its name this list collects all members for the item, in a fixed order:
			// whatever CreatePropertyAccessors appends through the ref argument, then the
			// declaration, then ShouldSerialize, then Reset.
			var accessors = SyntaxFactory.List<MemberDeclarationSyntax>();

			// The same flag later decides whether ShouldSerialize and Reset methods are considered
			// at all.
			var needsSetter = Generator.NeedsPropertySetter(symbol, splitPropertyItem);

			// When the resolved symbol differs from the incoming one, the explicit interface
			// branch below qualifies both the declaration and the returned name.
			var actualProperty = ApiGenerator.GetActualMemberSymbol(symbol);

			// A split entry supplies its own type, so several public properties built from one
			// symbol can expose different types.
			IGTypeSymbol propType = splitPropertyItem == null ? IGTypeSymbol.FromType(symbol.Type, Generator) : splitPropertyItem.Info.PropertyType;

			DelegateWrapperInfo wrapperInfo = DelegateWrapperBuilder.GetWrapperInfo(symbol, propType, newPropertyName, splitPropertyItem, this);
			var propAccessors = this.CreatePropertyAccessors(symbol, propType, needsSetter, ref accessors, splitPropertyItem, wrapperInfo);

			BasePropertyDeclarationSyntax prop;
			// Ordinary properties are built by CreatePropertySyntax, which receives the split doc
			// comment; the indexer path below builds the declaration inline and never uses
			// splitPropertyDocComment.
			if (symbol.IsIndexer == false)
			{
				prop = this.CreatePropertySyntax(symbol, propType, newPropertyName, propAccessors, splitPropertyItem, splitPropertyDocComment);
			}
			else
			{
				var parameerListSyntax = SyntaxFactory.SeparatedList<ParameterSyntax>();
				// Parameter names are kept as declared, while their types are mapped through
				// QualifiedRenameVisitor like the indexer's return type.
				foreach (var p in symbol.Parameters)
				{
					parameerListSyntax = parameerListSyntax.Add(
						GeneratorUtilities.ToParameter(p.Name, this.Generator.QualifiedRenameVisitor.Visit(p.Type)));
				}

				var modifiers = TypeBuilderBase.GetNewMemberTokens(symbol);
				var indexer = SyntaxFactory.IndexerDeclaration(this.Generator.QualifiedRenameVisitor.Visit(symbol.Type))
					.WithModifiers(modifiers)
					.WithAccessorList(SyntaxFactory.AccessorList(propAccessors))
					.WithParameterList(SyntaxFactory.BracketedParameterList(parameerListSyntax));

				indexer = this.Generator.WithDocumentCommentAndAttributes(symbol, indexer);

				// move the leading trivia down to just before the property keyword so that if the method has doc comments they get
				// serialized correctly - since the ToString() method of the syntax type will not serialize leading trivia before an attribute list, which happens
				// later in this method.
				var trivia = indexer.GetLeadingTrivia();
				indexer = indexer.WithLeadingTrivia(SyntaxTriviaList.Empty);

				// Generator-supplied attributes are added before any attributes carried by the
				// split entry, so they appear first in the output.
				var additionalAttr = GetAdditionalPropertyAttributes(symbol, propType, newPropertyName, splitPropertyItem);
				if (additionalAttr != null)
				{
					indexer = indexer.AddAttributeLists(additionalAttr);
				}

				if (splitPropertyItem != null && splitPropertyItem.Info.Attributes != null)
				{
					indexer = indexer.AddAttributeLists(splitPropertyItem.Info.Attributes);
				}

				// Puts the saved doc comment trivia back in front of the attribute lists added
				// above.
				indexer = GeneratorUtilities.InsertLeadingTrivia(indexer, trivia);

				prop = indexer;
			}

			// this tells us if we need to rename the member we're creating and change
			// how we map the actual symbol
			if (actualProperty != symbol)
			{
				// we need to explicitly declare the relationship
				NameSyntax explicitInterface = (NameSyntax)this.Generator.QualifiedRenameVisitor.Visit(actualProperty.ContainingType);
				// Only property and indexer declarations carry an explicit interface specifier, so
				// the base type has to be cast to the concrete kind.
				if (prop is PropertyDeclarationSyntax)
				{
					// this will fail at runtime w/ an exception, so include the fully qualified containing type name
					prop = ((PropertyDeclarationSyntax)prop).WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(explicitInterface));
				}
				else //indexer
				{
					prop = ((IndexerDeclarationSyntax)prop).WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier(explicitInterface));
				}

				// From here on the name is the visited containing type, after
				// RemoveGlobalAliasQualifier, joined to the property name with a dot. This
				// qualified name is what the returned item and any helper method names use.
				newPropertyName = GeneratorUtilities.RemoveGlobalAliasQualifier(this.Generator.QualifiedRenameVisitor.Visit(actualProperty.ContainingType)) + "." + newPropertyName;
			}

			// Added after the members CreatePropertyAccessors placed in the list, so accessor
			// helpers precede the declaration.
			accessors = accessors.Add(prop);

			// create member that implements ShouldSerialize and Reset members if the property has a setter
			if (needsSetter && !GeneratorUtilities.IsExplicitInterfaceImplementation(symbol) && !symbol.IsIndexer)
			{
				// A dynamic default is tried first and the static default only when it yields
				// null. When both are null, neither ShouldSerialize nor Reset is emitted.
				ExpressionSyntax defaultValueExpression = Generator.GetDynamicDefaultValue(GeneratorUtilities.CreateThisOrBaseMemberAccess(this.GetImplementationMember(symbol.ContainingType), true), symbol, splitPropertyItem, true) ??
					Generator.GetDefaultValue(symbol, splitPropertyItem, true);

				if (defaultValueExpression != null)
				{
					// ShouldSerialize and Reset are switched independently per containing type,
					// but both share the one default expression.
					if (this.ShouldIncludeShouldSerializeMethods(symbol.ContainingType))
					{
						ExpressionSyntax serializableExpression =
							SyntaxFactory.BinaryExpression(SyntaxKind.NotEqualsExpression,
								GeneratorUtilities.CreateThisOrBaseMemberAccess(newPropertyName, true),
								defaultValueExpression);

						// special case here for the floating point types, float and double.
						// Instead of the '!=' operator, we use the Equals() method of the type when it implements IEquatable<T>
						// so that the "ShouldSerialize" method compares the value the same way the type does.
						if (symbol.Type.SpecialType == SpecialType.System_Single || symbol.Type.SpecialType == SpecialType.System_Double)
						{
							// IEquatable<T> is found by comparing each interface's unconstructed
							// form with IEquatableType, so the closed IEquatable<double> or
							// IEquatable<float> matches.
							var equatableInterface = symbol.Type.AllInterfaces.FirstOrDefault(n => n.ConstructedFrom.Equals(this.IEquatableType));
							if (equatableInterface != null && symbol.Type.IsValueType)
							{
								// Takes the first member named Equals on the interface and asks
								// the type for its implementation. If none is found, or it can't
								// be referenced by name, the plain != comparison stays.
								var equatableMethod = symbol.Type.FindImplementationForInterfaceMember(equatableInterface.GetMembers("Equals").First());
								if (equatableMethod != null && equatableMethod.CanBeReferencedByName)
								{
									// Yields a negated Name.Equals((T)default) call. With a
									// default of double.NaN, NaN != NaN is true, so != would
									// report serialization for an unchanged value, while
									// NaN.Equals(NaN) is true and this returns false.
									serializableExpression = SyntaxFactory.PrefixUnaryExpression(SyntaxKind.LogicalNotExpression, SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(
										SyntaxKind.SimpleMemberAccessExpression,
										GeneratorUtilities.CreateThisOrBaseMemberAccess(newPropertyName, true),
										SyntaxFactory.IdentifierName("Equals")))
										.WithArgumentList(GeneratorUtilities.ToArgumentList(SyntaxFactory.CastExpression(propType.TypeSyntax, defaultValueExpression))));
								}
							}
						}

						// Emits a protected bool ShouldSerialize method named after the property,
						// with a generated summary, returns and seealso doc comment pointing at
						// the property.
						MethodDeclarationSyntax shouldSerializeMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Bool, "ShouldSerialize" + newPropertyName)
						.WithModifiers(GeneratorUtilities.ProtectedTokenList)
						.WithBody(SyntaxFactory.Block(
							SyntaxFactory.ReturnStatement(
								serializableExpression))).WithLeadingTrivia(SyntaxFactory.Trivia(
									DocumentCommentUtilities.AddSeeAlso(DocumentCommentUtilities.AddReturns(
										DocumentCommentUtilities.CreateSingleLineComment(
												DocumentCommentUtilities.CreateLiteral("Indicates if the "),
												DocumentCommentUtilities.CreateSee(
													SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(newPropertyName))),
												DocumentCommentUtilities.CreateLiteral(" property needs to be serialized.")),
											DocumentCommentUtilities.CreateLiteral("A boolean indicating if the property needs to be serialized.")),
										SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(newPropertyName)))));

						accessors = accessors.Add(shouldSerializeMethod);
					}

					if (this.ShouldIncludeResetMethods(symbol.ContainingType))
					{
						// Emits a public void Reset method that assigns the same default
						// expression back to the property and is marked EditorBrowsable advanced.
						MethodDeclarationSyntax resetPropertyMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, "Reset" + newPropertyName)
							.WithModifiers(GeneratorUtilities.PublicTokenList).WithBody(SyntaxFactory.Block(
								SyntaxFactory.ExpressionStatement(
									SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, GeneratorUtilities.CreateThisOrBaseMemberAccess(newPropertyName, true),
									defaultValueExpression))))
							.WithAttributeLists(SyntaxFactory.SingletonList<AttributeListSyntax>(Generator.GetEditorBrowsableAdvancedAttributeList()))
							.WithLeadingTrivia(SyntaxFactory.Trivia(
								DocumentCommentUtilities.AddSeeAlso(
									DocumentCommentUtilities.CreateSingleLineComment(
										DocumentCommentUtilities.CreateLiteral("Resets the "),
										DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(newPropertyName))),
										DocumentCommentUtilities.CreateLiteral(" property to its default value.")),
									SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(newPropertyName)))));

						accessors = accessors.Add(resetPropertyMethod);
					}
				}
			}

			return new MemberDeclarationItem(newPropertyName, accessors);
		}


		/// <summary>
		/// Creates a list of <see cref="MemberDeclarationSyntax"/> instances representing properties that wrap a property represented by the provided <paramref name="symbol"/>.
		/// </summary>
		/// <param name="symbol">A <see cref="IPropertySymbol"/> representing a property that needs to be wrapped with new properties.</param>
		protected internal ImmutableArray<MemberDeclarationItem> CreatePropertyItems(IPropertySymbol symbol, TypeDefinition definition)
		{
			ImmutableArray<MemberDeclarationItem> properties = ImmutableArray<MemberDeclarationItem>.Empty;
			// Split info describes how one source property is exposed as several public
			// properties, each with its own name, type, comment and compilation constant.
			var splitProperties = Generator.GetSplitPropertyInfo(symbol, false);
			// Indexers can't be split, so the error is logged and processing falls back to a
			// single indexer.
			if (symbol.IsIndexer && splitProperties.Length > 0)
			{
				Generator.LogError(symbol, "An indexer property cannot be split into multiple public properties");
				splitProperties = ImmutableArray<SplitPropertyItem>.Empty;
			}

			if (splitProperties.IsEmpty)
			{
				// The name comes from the resolved member, so an explicit interface implementation
				// is named after the interface member.
				var actualProperty = ApiGenerator.GetActualMemberSymbol(symbol);
				string newPropertyName = Generator.GetMemberName(actualProperty).ToString();

				var propItem = CreatePropertyItem(symbol, newPropertyName, null, null);
				if (propItem != null)
				{
					properties = properties.Add(propItem);
				}
			}
			else
			{
				// Each split entry produces its own item wrapped in that entry's compilation
				// constant; entries that yield null are skipped.
				foreach (var item in splitProperties)
				{
					var splitPropertyItem = this.CreatePropertyItem(symbol, item.Name, item, item.Comment);

					if (splitPropertyItem != null)
					{
						properties = properties.Add(splitPropertyItem.WithIfDef(item.Info.CompilationConstant));
					}
				}

				// As a side effect the sync helper is added to the definition's Methods rather
				// than returned, guarded by the symbol's own ifdef.
				if (NeedsSyncFlattenHelperMethodsResolved(symbol))
				{
					var members = new List<MemberDeclarationSyntax>();
					Generator.FlattenedPropertyHelper.AddSyncFlattenedPropertyMembers(members, this, symbol, GeneratorUtilities.CreateThisOrBaseMemberAccess(TypeBuilder.ImplementationPropertyName, true), ShouldUseWeakEventHandler(symbol.ContainingType));
					var method = new MemberDeclarationItem(Generator.FlattenedPropertyHelper.GetSyncFlattenedMethodName(symbol), SyntaxFactory.List<MemberDeclarationSyntax>(members)).WithIfDef(Generator.GetIfDef(symbol));
					definition.Methods.Add(method);
				}
			}

			return properties;
		}

		/// <summary>
		/// The generated struct wraps a value of the original struct. A private field holds it, an
		/// internal constructor sets it, an internal property returns it, and Equals and
		/// GetHashCode are built over that field.
		/// </summary>
		protected virtual StructDefinition CreateStructDefinition(INamedTypeSymbol symbol)
		{
			GeneratorTypeInfo typeInfo = Generator.GetTypeInfo(symbol);
			StructDefinition sd = new StructDefinition(
				SyntaxFactory.StructDeclaration(typeInfo.Name)
				.WithTypeParameterList(GetPublicTypeParameterList(symbol))
				.WithModifiers(GeneratorUtilities.PublicPartialTokenList));

			// The fully qualified name of the wrapped struct, used as the field type, the
			// constructor parameter type and the property type.
			var classType = (NameSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol);

			this.AddInterfaceBaseTypes(sd, symbol);

			// IWidgetExternal is implemented inline only when it is not separated; otherwise
			// CreateTypes emits it in a separate external partial type.
			if (!Generator.ShouldSeparateIWidgetExternalImplementation)
			{
				// implement the IWidget interface
				sd.AddBaseType(SyntaxFactory.SimpleBaseType(GetIWidgetExternalObjectType(this.IsXamarinFormsBuilder)));
				sd.Properties.Add(new MemberDeclarationItem("IWidgetExternal", SyntaxFactory.List<MemberDeclarationSyntax>(
					this.CreateIWidgetExternalObjectImpl(symbol, this.IsXamarinFormsBuilder))));
			}

			AddImplementationField(sd, classType, GeneratorUtilities.PrivateTokenList);

			// create the ctor
			ConstructorDeclarationSyntax ctor = SyntaxFactory.ConstructorDeclaration(typeInfo.Name)
				.WithParameterList(GeneratorUtilities.ToParameterList(TypeBuilder.ImplementationCtorParameter, classType))
				// ensure it's only available internally
                .WithModifiers(GeneratorUtilities.InternalTokenList).WithBody(SyntaxFactory.Block(SyntaxFactory.ExpressionStatement(
						GeneratorUtilities.Assign(SyntaxFactory.IdentifierName(TypeBuilder.ImplementationFieldName), SyntaxFactory.IdentifierName(TypeBuilder.ImplementationCtorParameter)))));
			sd.Constructors.Add(new MemberDeclarationItem(typeInfo.Name, ctor));

			ReturnStatementSyntax returnStmt = SyntaxFactory.ReturnStatement(SyntaxFactory.IdentifierName(TypeBuilder.ImplementationFieldName));
			AddImplementationProperty(sd, classType, returnStmt, GeneratorUtilities.InternalTokenList);

			var typeIdentifier = SyntaxFactory.IdentifierName(typeInfo.Name);
			// Equality and hashing are delegated to the wrapped field, so two wrappers around
			// equal values compare equal.
			AddEqualsAndGetHashCodeOverrides(sd, typeIdentifier, TypeBuilder.ImplementationFieldName);
			return sd;
		}

		/// <summary>
		/// Generates all of the types required to wrap the incoming symbol.
		/// </summary>
		/// <param name="symbol">A <see cref="INamedTypeSymbol"/> that will need to be wrapped.</param>
		public override void CreateTypes(CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace)
		{
			TypeDefinition typeDef;
			// Each kind either fills typeDef for the shared steps after the switch or returns
			// early.
			switch (symbol.TypeKind)
			{
				case TypeKind.Class:
					typeDef = CreateClassDefinition(symbol);
					break;
				case TypeKind.Struct:
					typeDef = CreateStructDefinition(symbol);
					break;
				case TypeKind.Interface:
					typeDef = CreateInterfaceDefinition(symbol);
					break;
				case TypeKind.Enum:
					{
						// Enums are copied from their first declaring syntax and passed through
						// EnumRewriter. First throws when the symbol has no declaring syntax, so
						// only source-declared enums can be wrapped.
						var en = symbol.DeclaringSyntaxReferences.First().GetSyntax() as EnumDeclarationSyntax;
						var en2 = (EnumDeclarationSyntax)this.EnumRewriter.Visit(en);
						en2 = Generator.WithIfDef(symbol, en2);
						builder.AddType(@namespace, en2, GeneratedTypeKind.MainPublicType);
						return;
					}
				case TypeKind.Delegate:
					{
						var del = symbol.DeclaringSyntaxReferences.First().GetSyntax() as DelegateDeclarationSyntax;
						// Delegates reuse the same rewriter; their original attributes are cleared
						// so that WithDocumentCommentAndAttributes supplies the attribute lists.
						var del2 = (DelegateDeclarationSyntax)this.EnumRewriter.Visit(del);
						del2 = del2.WithAttributeLists(default(SyntaxList<AttributeListSyntax>));
						del2 = Generator.WithDocumentCommentAndAttributes(symbol, del2);
						del2 = Generator.WithIfDef(symbol, del2);
						builder.AddType(@namespace, del2, GeneratedTypeKind.MainPublicType);
						return;
					}
				case TypeKind.Error:
				case TypeKind.Unknown:
				case TypeKind.Module:
				case TypeKind.Dynamic:
				case TypeKind.Array:
				// Other kinds produce no output and add nothing to the builder.
				default:
					return;
			}

			// Members must be populated before sorting and rendering, which is why initialization
			// comes first.
			InitializeTypeDefinition(symbol, typeDef);

			typeDef.SortMembers(Generator.MemberItemComparer);

			// Renders the sorted definition into the declaration that is added as the main public
			// type.
			var mainType = typeDef.CreateType(true);

			// The same ifdef expression wraps the main, internal and external types, so all parts
			// of a type are included or excluded together.
			var ifdefExpression = Generator.GetIfDefExpression(symbol);
			// if there's an ifdef check then we need to add it to the actual type here
			mainType = GeneratorUtilities.WithIfDef(ifdefExpression, mainType);

			// add the wrapper type to the callback
			builder.AddType(@namespace, mainType, GeneratedTypeKind.MainPublicType);

			// The internal partial is placed in the wrapped symbol's own namespace, not in the
			// namespace passed in.
			if (Generator.ShouldCreateIWidgetInternalImplementation && this.ShouldCreateIWidgetInternalImplementation(symbol))
			{
				var internalType = CreateInternalPartialType(symbol);
				if (internalType != null)
				{
					internalType = GeneratorUtilities.WithIfDef(ifdefExpression, internalType);
					builder.AddType(GeneratorUtilities.GetNamespace(symbol), internalType, GeneratedTypeKind.InternalPartialType);
				}
			}

			if (Generator.ShouldSeparateIWidgetExternalImplementation)
			{
				var ext = CreateExternalWidgetPartialType(symbol);

				if (ext != null)
				{
					ext = GeneratorUtilities.WithIfDef(ifdefExpression, ext);
					builder.AddType(@namespace, ext, GeneratedTypeKind.ExtendedPublicPartialType);
				}
			}

			// The lazy setter partial is only generated when internal classes share the assembly.
			if (Generator.AreInternalClassesInSeparateAssembly == false)
			{
				// add properties on the external type that can be set inside markup extensions etc.
				Generator.FlattenedPropertyHelper.AddLazySetterPropertiesPartialClass(builder, symbol);
			}

		}

		/// <summary>
		/// Creates an operator overload declaration syntax for wrapiing and unwrapping unary operators..
		/// </summary>
		protected OperatorDeclarationSyntax CreateUnaryImplementationOperatorOverload(IMethodSymbol unaryOperatorSymbol, SyntaxKind operatorToken, SyntaxKind expressionOperator)
		{
			// Only the first parameter is read, as a unary operator has exactly one.
			var param = unaryOperatorSymbol.Parameters[0];
			var returnType = this.Generator.QualifiedRenameVisitor.Visit(unaryOperatorSymbol.ReturnType);
			var paramType = this.Generator.QualifiedRenameVisitor.Visit(param.Type);

			OperatorDeclarationSyntax operatorCtorDecl = SyntaxFactory.OperatorDeclaration(returnType, SyntaxFactory.Token(operatorToken))
				.WithParameterList(GeneratorUtilities.ToParameterList(param.Name, paramType)).WithModifiers(GeneratorUtilities.PublicStaticTokenList);

			// The body converts the parameter to the wrapped type, applies expressionOperator, and
			// converts the result back. For unary minus this gives operator -(x) returning the
			// converted form of -(converted x).
			var paramExpression = this.Generator.ConvertToType(param.Type, SyntaxFactory.IdentifierName(param.Name), unaryOperatorSymbol.ContainingType, param);
			var exprStmt = SyntaxFactory.PrefixUnaryExpression(expressionOperator, paramExpression);

			return operatorCtorDecl.WithBody(SyntaxFactory.Block(SyntaxFactory.ReturnStatement(
					this.Generator.ConvertFromType(unaryOperatorSymbol.ReturnType, exprStmt, unaryOperatorSymbol.ContainingType, unaryOperatorSymbol))));
		}

		/// <summary>
		/// Virtual so derived builders can expose the external object under a different member
		/// name.
		/// </summary>
		internal virtual string ExternalObjectMemberName
		{
			get { return ExternalObjectPropertyName; }
		}

		/// <summary>
		/// Virtual so derived builders can use a different registration class name.
		/// </summary>
		internal virtual string ExternalObjectRegistrationClassName
		{
			get { return "ExternalObjectRegistration"; }
		}
	}
}
