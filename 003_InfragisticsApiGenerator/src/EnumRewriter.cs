using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Linq;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Rewrites enum and delegate declarations for the generated API: mapped names, public
	/// modifiers, explicit enum values, and leading trivia rebuilt from the original node.
	/// </summary>
	public class EnumRewriter : DocumentCommentRewriter
	{
		public EnumRewriter(ApiGenerator generator)
			: base(generator)
		{
		}

		#region Overrides

		#region VisitDelegateDeclaration

		public override SyntaxNode VisitDelegateDeclaration(DelegateDeclarationSyntax node)
		{
			var originalNode = node;
			// The semantic model is bound to the original tree, so symbols and mapped identifiers
			// are looked up from originalNode, never from the rewritten node.
			node = (DelegateDeclarationSyntax)base.VisitDelegateDeclaration(node);
			var originalLeadingTrivia = GeneratorUtilities.RemoveUnnecessaryTrivia(node.GetLeadingTrivia());
			var symbol = CSharpExtensions.GetDeclaredSymbol(this.Generator.GetSemanticModel(originalNode.SyntaxTree), originalNode);

			node = node.WithIdentifier(this.Generator.GetMappedIdentifier(originalNode));

			// always use public modifiers
			var modifiers = symbol.IsStatic ?
				GeneratorUtilities.PublicStaticTokenList :
				GeneratorUtilities.PublicTokenList;
			node = node.WithModifiers(modifiers);

			node = node.WithLeadingTrivia(originalLeadingTrivia);
			return node;
		}

		#endregion // VisitDelegateDeclaration

		#region VisitEnumMemberDeclaration

		public override SyntaxNode VisitEnumMemberDeclaration(EnumMemberDeclarationSyntax node)
		{
			var originalNode = node;
			node = (EnumMemberDeclarationSyntax)base.VisitEnumMemberDeclaration(node);

			// The symbol is only resolved when it is needed, for an explicit value or for
			// attributes; otherwise it stays null and is passed to WithIfDef as null.
			IFieldSymbol symbol =
				node.EqualsValue != null || originalNode.AttributeLists.Count > 0 ?
				CSharpExtensions.GetDeclaredSymbol(this.Generator.GetSemanticModel(originalNode.SyntaxTree), originalNode) :
				null;

            var originalLeadingTrivia = originalNode.GetLeadingTrivia();
            var newLeadingTrivia = this.VisitList(originalLeadingTrivia);
            newLeadingTrivia = GeneratorUtilities.RemoveUnnecessaryTrivia(newLeadingTrivia);

			// write out the constant value as an explicit enum value
			if (node.EqualsValue != null && symbol != null)
			{
                // ConstantValue is the folded value, so an initializer such as "A | B" or "1 << 3"
                // is written out as its literal, e.g. 8.
                var value = this.Generator.SyntaxGenerator.LiteralExpression(symbol.ConstantValue)
                    .WithLeadingTrivia(SyntaxFactory.Space);

                node = node.WithEqualsValue(SyntaxFactory.EqualsValueClause((ExpressionSyntax)value));
			}

            // fix up the positioning of the trivia on the identifier
            var identifierLeading = originalNode.Identifier.LeadingTrivia;

            var mappedIdentifier = this.Generator.GetMemberIdentifier(originalNode.Identifier);

            // Identifier trivia is only reapplied when it differs from the member's own leading
            // trivia; when they match, it would otherwise be emitted twice.
            if (!GeneratorUtilities.IsEquivalentTo(identifierLeading, originalLeadingTrivia) &&
				identifierLeading.Count > 0)
			{
				mappedIdentifier = mappedIdentifier.WithLeadingTrivia(
							GeneratorUtilities.RemoveUnnecessaryTrivia(this.VisitList(identifierLeading)));
            }

            node = node.WithIdentifier(mappedIdentifier);

			// Enum member might not contain leading trivia after updating the 
			// identifier.
			if (GeneratorUtilities.IsEquivalentTo(identifierLeading, node.GetLeadingTrivia()))
				node = GeneratorUtilities.InsertLeadingTrivia(node, newLeadingTrivia);
			else
				node = node.WithLeadingTrivia(newLeadingTrivia);

			// remove trivia between the member and the preceeding comma
			node = node.WithLeadingTrivia(
				GeneratorUtilities.RemoveUnnecessaryTrivia(node.GetLeadingTrivia()));

			// Runs last so the conditional wrapper goes around the fully rewritten member and its
			// trivia.
			node = this.Generator.WithIfDef(symbol, node);
            
			return node;
        }

		#endregion // VisitEnumMemberDeclaration

		#region VisitEnumDeclaration

		public override SyntaxNode VisitEnumDeclaration(EnumDeclarationSyntax node)
		{
			var originalNode = node;
			node = (EnumDeclarationSyntax)base.VisitEnumDeclaration(node);
            // Taken from the rewritten node, so regions the base rewriter removed are already
            // gone; newLeadingTrivia below comes from the original node instead.
            var originalLeadingTrivia = node.GetLeadingTrivia();

			// always remove regions that slipped through from the base rewriter
			var newLeadingTrivia = this.VisitList(originalNode.GetLeadingTrivia());

			node = node.WithIdentifier(this.Generator.GetMappedIdentifier(originalNode))
				.WithModifiers(DocumentCommentRewriter.CreatePublicModifiers(node.Modifiers));

			if (GeneratorUtilities.IsEquivalentTo(
				GeneratorUtilities.RemoveWhitespaceTrivia(originalLeadingTrivia),
				GeneratorUtilities.RemoveWhitespaceTrivia(newLeadingTrivia)))
			{
				// #re991 - some comments were getting duplicated since we were
				// adding the original trivia back in
				node = node.WithLeadingTrivia(GeneratorUtilities.RemoveLeadingRegions(newLeadingTrivia));
			}
            else
			{
				// Fewer items and every remaining item equal to the same position in the old list
				// means only trailing regions were stripped; the index loop is in range because
				// newLeadingTrivia is shorter.
				bool onlyRemovedRegions = newLeadingTrivia.Count < originalLeadingTrivia.Count;
				if (onlyRemovedRegions)
				{
					for (int i = 0; i < newLeadingTrivia.Count; i++)
					{
						if (!newLeadingTrivia[i].IsEquivalentTo(originalLeadingTrivia[i]))
						{
							onlyRemovedRegions = false;
							break;
						}
					}
				}

				// if the new trivia is the same as the old then the list will have the same
				// exact count but the underlying objects will be different due to regions being
				// stripped out. if the only thing changed is removal of regions then
				// there's no reason to re-add the original trivia back in since it 
				// creates more unnecessary work with regards to removing blank lines
				// for instance. so only call insert if we really did something beyond
				// remove a region.
				if (!onlyRemovedRegions)
					node = GeneratorUtilities.InsertLeadingTrivia(node, GeneratorUtilities.RemoveLeadingRegions(newLeadingTrivia));
			}

			// Applied on every path so blank lines left over from region removal or insertion are
			// trimmed.
			node = node.WithLeadingTrivia(GeneratorUtilities.RemoveUnnecessaryTrivia(node.GetLeadingTrivia()));
			return node;
        }

		#endregion // VisitEnumDeclaration

		#endregion // Overrides
	}
}
