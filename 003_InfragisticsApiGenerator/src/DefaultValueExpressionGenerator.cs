using Ig = Infragistics.ApiGenerator;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using System.Collections.Generic;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using System;
using System.Xml.Linq;
using System.Linq;
using System.Collections.Immutable;
using System.Xml.XPath;
using System.Threading;
using SA = System.Runtime.InteropServices;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Works out the default value of a wrapped property from the initializer of its backing field,
	/// rewriting names so the result fits the generated API.
	/// </summary>
	internal class DefaultValueExpressionGenerator
	{
		private readonly ApiGenerator _generator;

		// When we are getting the default value from a property, we need to follow thse steps
		// we get the backing field for the property if we can (if we cannot, we can bail out)
		// for fields, we first need to get the declared initializer ie.; <initializer>())
		// using that expression, we get the constant value or the related member (if any), for example "IgDefaultValues.Default"

		private readonly List<ReturnStatementSyntax> _returnStatements;
		/// <summary>
		/// Renames types as well as members; used when the default must be expressed in the public
		/// wrapper's types.
		/// </summary>
		private readonly CSharpSyntaxRewriter _renamingExpressionRewriter;
		/// <summary>
		/// Leaves type names alone; used when the default stays in the wrapped library's own types.
		/// </summary>
		private readonly CSharpSyntaxRewriter _defaultExpressionRewriter;
		private readonly Func<ISymbol, bool> _shouldIncludeMember;
		internal DefaultValueExpressionGenerator(ApiGenerator generator, Func<ISymbol, bool> shouldIncludeMember)
		{
			_generator = generator;
			_returnStatements = new List<ReturnStatementSyntax>();
			_renamingExpressionRewriter = new Ig.NameSyntaxRewriter(generator, addNamespaceAlias: false, renameTypes: true);
			_defaultExpressionRewriter = new Ig.NameSyntaxRewriter(generator, addNamespaceAlias: false, renameTypes: false);
			_shouldIncludeMember = shouldIncludeMember;
		}

		/// <summary>
		/// Finds the field a getter returns, or null when there is no getter, no block body
		/// (expression-bodied or auto properties) or more than one return statement, since then no
		/// single field is known.
		/// </summary>
		internal IFieldSymbol GetBackingField(IPropertySymbol property)
		{
			if (property.GetMethod != null)
			{
				SyntaxReference s = property.GetMethod.DeclaringSyntaxReferences.FirstOrDefault();
				if (s != null)
				{
					AccessorDeclarationSyntax accessorDeclaration = s.GetSyntax(this._generator.CancellationToken) as AccessorDeclarationSyntax;
					BlockSyntax body = accessorDeclaration?.Body;
					if (body != null)
					{
						// The list is shared between calls, so it must be cleared first; this also
						// makes the class unsafe to use from several threads at once.
						this._returnStatements.Clear();
						this._returnStatements.AddRange(body.DescendantNodes(null, false).OfType<ReturnStatementSyntax>());
						if (this._returnStatements.Count == 1)
						{
							ReturnStatementSyntax returnStatement = this._returnStatements[0];
							ExpressionSyntax returnExpression = returnStatement.Expression;
							SemanticModel currentModel = _generator.GetSemanticModel(returnExpression.SyntaxTree);
							if (currentModel != null)
							{
								// Null when the returned expression is not a plain field
								// reference, for example a computed value.
								return currentModel.GetSymbolInfo(returnExpression, this._generator.CancellationToken).Symbol as IFieldSymbol;
							}
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Returns null when no backing field is found, which tells the caller that no default is
		/// known.
		/// </summary>
		internal ExpressionSyntax GetDefaultValue(IPropertySymbol property, bool convertToPublicType)
		{
			IFieldSymbol field = GetBackingField(property);
			if (field == null)
				return null;

			return GetDefaultValue(field, convertToPublicType);
		}
		
		/// <summary>
		/// Returns null when the field has no initializer; otherwise returns an expression that the
		/// generated code can use in place of the initializer.
		/// </summary>
		private ExpressionSyntax GetDefaultValue(IFieldSymbol field, bool convertToPublicType)
		{
			// first we need to determine if we have a default value for this field
			VariableDeclaratorSyntax variableDeclarator = field.DeclaringSyntaxReferences.FirstOrDefault()?.GetSyntax(_generator.CancellationToken) as VariableDeclaratorSyntax;
			if (variableDeclarator != null && variableDeclarator.Initializer != null)
			{
				ExpressionSyntax initializer = variableDeclarator.Initializer.Value;
				SemanticModel currentModel = _generator.GetSemanticModel(initializer.SyntaxTree);
				if (currentModel != null)
				{
					LiteralExpressionSyntax literal = initializer as LiteralExpressionSyntax;
					if (literal != null)
					{
						switch (literal.Token.Kind())
						{
							case SyntaxKind.NumericLiteralToken:
								var constantValue = currentModel.GetConstantValue(initializer, _generator.CancellationToken);
								if (constantValue.HasValue)
								{
									// The literal is converted to the field's own primitive type,
									// going through the underlying type for nullable fields, so
									// that the emitted literal has the right type; for example 0
									// for a double field becomes 0D rather than an int.
									Type finalType = GeneratorUtilities.GetPrimitiveType(GeneratorUtilities.GetUnderlyingType(field.Type) ?? field.Type);
									if (finalType != null)
									{
										// Convert.ChangeType throws if the constant cannot be
										// represented in the target type, so a mismatch stops
										// generation instead of producing a wrong literal.
										object finalValue = System.Convert.ChangeType(constantValue.Value, finalType);
										var expression = (this._generator.SyntaxGenerator.LiteralExpression(finalValue)) as ExpressionSyntax;
										if (expression != null)
											return expression;
									}
								}
								break;
						}
					}
					var initializerSymbolInfo = currentModel.GetSymbolInfo(initializer);
					if (initializerSymbolInfo.Symbol != null)
					{
						Microsoft.CodeAnalysis.Accessibility accessibility = initializerSymbolInfo.Symbol.DeclaredAccessibility;
						switch (accessibility)
						{
							// Members the wrapper cannot reference are replaced by their constant
							// value; for enum fields the enum member's own initializer is copied
							// instead.
							case Accessibility.Private:
							case Accessibility.ProtectedAndInternal:
							case Accessibility.Protected:
								IFieldSymbol initializerFieldSymbol = initializerSymbolInfo.Symbol as IFieldSymbol;
								if (initializerFieldSymbol != null && initializerFieldSymbol.HasConstantValue)
								{
									// we will use the constant value
									if (initializerFieldSymbol.Type.TypeKind == Microsoft.CodeAnalysis.TypeKind.Enum)
									{
										foreach (SyntaxReference n in initializerFieldSymbol.DeclaringSyntaxReferences)
										{
											VariableDeclaratorSyntax variable;
											if ((variable = n.GetSyntax(this._generator.CancellationToken) as VariableDeclaratorSyntax) != null)
											{
												// The last declaring reference wins. The copied
												// initializer may itself name private members; it is
												// only renamed further down.
												initializer = variable.Initializer.Value;
											}
										}
									}
									else
									{
										// we can use the constant value
										initializer = this._generator.SyntaxGenerator.LiteralExpression(initializerFieldSymbol.ConstantValue) as ExpressionSyntax;
									}
								}
								break;
							// Members that are not public, or that are filtered out by
							// _shouldIncludeMember, are not exposed by the wrapper. Fields are
							// therefore rebuilt as fully qualified names and converted through
							// ConvertFromType.
							case Accessibility.Internal:
							case Accessibility.ProtectedOrInternal:
							case Accessibility.Public:
								{
									var symbol = initializerSymbolInfo.Symbol;

									// A public member that passes the filter, or that has no
									// filter at all, falls through and is used as written.
									if (accessibility != Accessibility.Public || (symbol != null && _shouldIncludeMember != null && !_shouldIncludeMember(initializerSymbolInfo.Symbol))) {
										var fieldSymbol = initializerSymbolInfo.Symbol as IFieldSymbol;
										if (fieldSymbol != null) {
											// we don't want to use the non-pumblic type as the default because we don't expose this type. We 
											// need to create the syntax node from the symbol and check if we need need to convert the type.
											initializer = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(fieldSymbol) as NameSyntax;
											if (!convertToPublicType) {
												// don't use globan name, they'll follow the same namespacing rules as the current type.
												return initializer;
											}
											return this._generator.ConvertFromType(field.Type, initializer, field.ContainingType, field);
										}
										else {
											// use the default expression for what we are generating
											if (initializerSymbolInfo.Symbol is IMethodSymbol && convertToPublicType) {
												initializer = _defaultExpressionRewriter.Visit(initializer) as ExpressionSyntax;
												// convert to the public type if needed
												return this._generator.ConvertFromType(field.Type, initializer, field.ContainingType, field);
											}
										}
									}
								}
								break;
						}
					}
				}
				// Every path that reaches this point, including the literal that replaced a
				// constant, is renamed here.
				if (convertToPublicType)
				{
					initializer = _renamingExpressionRewriter.Visit(initializer) as ExpressionSyntax;
				}
				else {
					initializer = _defaultExpressionRewriter.Visit(initializer) as ExpressionSyntax;
				}
				// we determined that we did not have a member assignment to an internal or public member
				// we are going to return the full expression with the types renamed
				return initializer;
			}
			return null;
		}
	}
}
