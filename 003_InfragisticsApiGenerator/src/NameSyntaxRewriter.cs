/*
 * Sends every identifier, generic, qualified and alias-qualified name, and the right-hand name of
 * each member access, to `Generator.GetMappedType`. Each call passes a flag saying whether the
 * result may be written qualified, plus the `RenameTypes` setting fixed at construction.
 * Identifier names are the only case where that flag depends on context: `UseUnqualifiedName`
 * decides it from the parent node's kind. The other name forms always allow qualification.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;

namespace Infragistics.ApiGenerator
{
	public class NameSyntaxRewriter : CSharpSyntaxRewriter
	{
		protected readonly ApiGenerator Generator;
		internal readonly bool RenameTypes;

		public NameSyntaxRewriter(ApiGenerator generator, bool visitIntoStructuredTrivia, bool renameTypes)
			: base(visitIntoStructuredTrivia)
		{
			this.Generator = generator;
			this.RenameTypes = renameTypes;
		}

		#region Overrides

		#region VisitIdentifierName

		public override SyntaxNode VisitIdentifierName(IdentifierNameSyntax node)
		{
			// An identifier may be qualified unless its parent kind is one that
			// `UseUnqualifiedName` lists.
			return this.Generator.GetMappedType(node, !UseUnqualifiedName(node), this.RenameTypes);
		}

		#endregion // VisitIdentifierName

		#region VisitGenericName

		public override SyntaxNode VisitGenericName(GenericNameSyntax node)
		{
			return this.Generator.GetMappedType(node, true, this.RenameTypes);
		}

		#endregion // VisitGenericName

		#region VisitQualifiedName

		public override SyntaxNode VisitQualifiedName(QualifiedNameSyntax node)
		{
			return this.Generator.GetMappedType(node, true, this.RenameTypes);
		}
        #endregion //VisitQualifiedName

        #region VisitAliasQualifiedName
        public override SyntaxNode VisitAliasQualifiedName(AliasQualifiedNameSyntax node)
        {
            return this.Generator.GetMappedType(node, true, this.RenameTypes);
        }
        #endregion // VisitAliasQualifiedName

        #region VisitMemberAccessExpression

        /// <summary>
        /// The left expression is visited normally, so an identifier there reaches
        /// `VisitIdentifierName` with a member-access parent and may be qualified. The name after
        /// the dot is mapped directly with qualification disabled.
        /// </summary>
        public override SyntaxNode VisitMemberAccessExpression(MemberAccessExpressionSyntax node)
		{
			// exclude the entire member access expression:
			var expression = (ExpressionSyntax)this.Visit(node.Expression);
			var operatorToken = this.VisitToken(node.OperatorToken);
			var name = (SimpleNameSyntax)this.Generator.GetMappedType(node.Name, false, this.RenameTypes);

			return node.Update(expression, operatorToken, name);
		}
        #endregion // VisitMemberAccessExpression

        #endregion // Overrides

        #region Utility Methods

        #region UseUnqualifiedName

        /// <summary>
        /// Returns true when the parent is a pointer or conditional member access, a
        /// documentation-comment name, a named argument or initializer name (for example `x` in
        /// `f(x: 1)`), or a constraint clause. It also returns true when the identifier is already
        /// one segment of a larger qualified name.
        /// </summary>
        private static bool UseUnqualifiedName(NameSyntax node)
		{
			switch (node.Parent.Kind())
			{
				// member access through a pointer or a member binding
				case SyntaxKind.PointerMemberAccessExpression:
				case SyntaxKind.MemberBindingExpression:
					return true;

				// names within documentation comments, named arguments and constraint clauses
				case SyntaxKind.XmlNameAttribute:
				case SyntaxKind.NameMemberCref:
				case SyntaxKind.NameColon:
				case SyntaxKind.NameEquals:
				case SyntaxKind.TypeParameterConstraintClause:
					return true;

				// names that are part of a qualified name
				case SyntaxKind.QualifiedName:
				case SyntaxKind.AliasQualifiedName:
					return true;

				// For example, `a` in `a.b` arrives here with a simple member-access parent, so
				// qualification stays allowed.
				case SyntaxKind.SimpleMemberAccessExpression:
				default:
					return false;
			}
        }
        #endregion // UseUnqualifiedName

        #endregion // Utility Methods
    }
}
