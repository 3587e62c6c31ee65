using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Rewrites documentation comments, attributes and directive trivia for the generated API,
    /// renaming crefs and adding see-also entries for split properties.
    /// </summary>
    public class DocumentCommentRewriter : NameSyntaxRewriter
    {
        #region Member Variables

        /// <summary>
        /// Set only while a documentation comment is being visited, so nesting can be detected and
        /// reported.
        /// </summary>
        private bool _isInDocComment;

		/// <summary>
		/// Collected per documentation comment and cleared at the start of each one; each entry
		/// holds the property, its split items and the original cref attribute.
		/// </summary>
		private List<Tuple<IPropertySymbol, ImmutableArray<SplitPropertyItem>, XmlCrefAttributeSyntax>> _splitPropertySeeAlsos;

		#endregion // Member Variables

		#region Constructor

		public DocumentCommentRewriter(ApiGenerator generator)
            : base(generator, renameSymbols: true, renameNamespaces: true)
        {
        }

        #endregion // Constructor

        #region Base Class Overrides

        /// <summary>
        /// Returns null for generator-only attributes so the containing list drops them; the base
        /// visit still runs first.
        /// </summary>
        public override SyntaxNode VisitAttribute(AttributeSyntax node)
        {
            var result = base.VisitAttribute(node);
            var ti = Generator.GetSemanticModel(node.SyntaxTree).GetTypeInfo(node);
            if (!Generator.AttributeInfo.IsGeneratorAttributeType(ti.Type))
                return result;

            return null;
        }

        /// <summary>
        /// Walks attributes from last to first so that removing one by index never shifts the
        /// indices still to be visited.
        /// </summary>
        public override SyntaxNode VisitAttributeList(AttributeListSyntax node)
        {
            var openBracketToken = this.VisitToken(node.OpenBracketToken); 

            var target = (AttributeTargetSpecifierSyntax)this.Visit(node.Target);
            var attributes = node.Attributes;
            var attributesCopy = attributes;

			for (int i = attributesCopy.Count - 1; i >= 0; i--)
			{
				var item = attributes[i];
				var itemCopy = (AttributeSyntax)this.Visit(item);
				if (!object.Equals(item, itemCopy))
				{
					if (itemCopy == null)
					{
                        // When an attribute that is not the last is removed, its leading trivia
                        // moves to the previous attribute so comments on that line are kept. The
                        // first attribute has no previous one, so its trivia is not moved.
                        if (i > 0 && i < attributesCopy.Count - 1)
                        {
                            var trivia = item.GetLeadingTrivia().RemoveUnnecessaryTrivia().RemoveIfOnlyWhitespace();
                            if (trivia.Count > 0)
                            {
                                var newAttribute = GeneratorUtilities.InsertLeadingTrivia(attributesCopy[i - 1], trivia);
                                attributesCopy = attributesCopy.Replace(attributesCopy[i - 1], newAttribute);
                            }
                        }

						// Removing by index is valid because only positions above i have changed
						// so far.
						attributesCopy = attributesCopy.RemoveAt(i);
					}
					else
						attributesCopy = attributesCopy.Replace(attributesCopy[i], itemCopy);
				}
			}

            // An attribute list left with no attributes is removed entirely, because empty
            // brackets would not compile.
            if (attributesCopy.Count == 0)
                return null;

            var closeBracketToken = this.VisitToken(node.CloseBracketToken);
			return node.Update(openBracketToken, target, attributesCopy, closeBracketToken);
		}

		/// <summary>
		/// Visits one documentation comment, then appends see-also entries for the other parts of
		/// split properties, then rewrites generic braces.
		/// </summary>
		public override SyntaxNode VisitDocumentationCommentTrivia(DocumentationCommentTriviaSyntax node)
        {
            Generator.LogErrorIf(this._isInDocComment, node, "A nested document comment isn't valid/supported.");

            // The previous flag is restored in finally so it stays correct when the visit throws.
            var oldIsInDocComment = this._isInDocComment;
            this._isInDocComment = true;

            // The list is reused across comments, so entries gathered for one comment never reach
            // another.
            if (this._splitPropertySeeAlsos == null)
                this._splitPropertySeeAlsos = new List<Tuple<IPropertySymbol, ImmutableArray<SplitPropertyItem>, XmlCrefAttributeSyntax>>();
            else
                this._splitPropertySeeAlsos.Clear();

            try
            {
                var rewrittenNode = (DocumentationCommentTriviaSyntax)base.VisitDocumentationCommentTrivia(node);

                // Because of the way we walk the symbols, we have been ending up visiting each 
                // split property members more than once. Now we are capturing the split props
                // while we are walking so that we can use them up here for the rewritten node.
                // this insures we only visit this 1 time.
                //
                if (null != _splitPropertySeeAlsos && _splitPropertySeeAlsos.Count > 0)
                {
                    foreach (var item in _splitPropertySeeAlsos)
                    {
                        // The preferred rename index has to be restored even when a visit fails,
                        // because a non-null value also stops new captures in
                        // VisitXmlCrefAttribute.
                        var oldPropIndex = Generator.TempPreferredPropertyRenameIndex;

                        try
                        {
                            // Starts at 1 because item 0 is the name the original cref already
                            // gets; each other split item adds a see-also.
                            for (int i = 1; i < item.Item2.Length; i++)
                            {
                                // Revisiting the same cref with this index set renames it to the
                                // i-th split property. For example, a property split into three
                                // parts gives two more see-alsos, for index 1 and index 2.
                                Generator.TempPreferredPropertyRenameIndex = Tuple.Create<IPropertySymbol, int>(item.Item1, i);
                                var seeAlso = (XmlCrefAttributeSyntax)this.Visit(item.Item3);

                                rewrittenNode = rewrittenNode.AddSeeAlso(seeAlso.Cref);
                            }
                        }
                        finally
                        {
                            Generator.TempPreferredPropertyRenameIndex = oldPropIndex;
                        }
                    }
                }

                // now handle a generics issue that gets me when I rename a symbol to a different generic and
                var newNode = (DocumentationCommentTriviaSyntax)DocumentCommentGenericRewriter.Instance.Visit(rewrittenNode);

                return newNode;
            }
            finally
            {
                this._isInDocComment = oldIsInDocComment;
            }
        }

        /// <summary>
        /// Overridden so that when a node is removed its leading trivia moves to the next surviving
        /// node, or onto the previous one, instead of leaving blank doc-comment lines behind.
        /// </summary>
        public override SyntaxList<TNode> VisitList<TNode>(SyntaxList<TNode> list)
        {
            List<TNode> newNodes = null;
            var triviaToTransfer = SyntaxTriviaList.Empty;

            for (int i = 0; i < list.Count; i++)
            {
                var node = list[i];
                var newNode = this.VisitListElement(node);

                if (newNode != node)
                {
                    // lazy allocate the node list to contain the new items
                    if (newNodes == null)
                    {
                        newNodes = new List<TNode>();

                        // add any previous nodes
                        if (i > 0)
                            newNodes.AddRange(list.Take(i));
                    }

                    // A node whose kind is None counts as removed, the same as null; the token
                    // replacement below relies on this.
                    if (newNode != null && newNode.Kind() != SyntaxKind.None)
                    {
                        // the new node is to be added - are there any leading trivia pendign from a removed node?
                        if (triviaToTransfer.Count > 0)
                        {
                            // if so add these to the new node - this will simplify the final results since we can
                            // avoid potential extra whitespace
                            newNode = newNode.InsertLeadingTrivia(triviaToTransfer);
                            triviaToTransfer = SyntaxTriviaList.Empty;
                        }

                        newNodes.Add(newNode);
                    }
                    else if (newNodes.Count > 0)
                    {
                        // the new node is actually being removed, so pass along the leading and trailing trivia
                        // holding on to them until we find the next node to apply them to; if there is a trailing newline
                        // keep it since that will be the leading trivia of the next node and will result in a double blank
                        // line if we don't.
                        var lastAddedIndex = newNodes.Count - 1;

                        // first apply the leading trivia from the old node in case it had a line containing the comment - we don't want to remove that
                        var newTriviaToTransfer = triviaToTransfer.AddRange(this.VisitList(node.GetLeadingTrivia()));

                        // NOTE: we don't want to return comments tied to the node just removed)
                        var trailingTrivia = node.GetTrailingTrivia();
                        // Trivia that was pending has already been copied into
                        // newTriviaToTransfer, so it is reset here to avoid applying it twice.
                        triviaToTransfer = SyntaxTriviaList.Empty;

                        // A lone trailing newline is dropped because the next node's leading
                        // trivia already starts a line, and keeping it would give a double blank
                        // line.
                        if (trailingTrivia.Count == 1 && trailingTrivia[0].Kind() == SyntaxKind.EndOfLineTrivia)
                        {
                            trailingTrivia = SyntaxFactory.TriviaList();
                        }

                        // There are cases where we'll combine xml element start tags into one. In this case the 
                        // list will contain > start, child, < end. Lets check if we end up in a configuration like
                        // that and if so strip any equivalent space/crlf's before the last end. We'll do this via 
                        // a bit of a hack - changing the kind of the token to a none which will then have the effect
                        // of removing it from the list since we ignore any.
                        var lastChild = newNodes[lastAddedIndex].ChildNodesAndTokens().Last();
                        if (lastChild.IsToken && lastChild.Kind() == SyntaxKind.XmlTextLiteralToken)
                        {
                            var leadingToEndTag = lastChild.GetLeadingTrivia();

                            if ((lastChild.GetTrailingTrivia().Count == 0 && leadingToEndTag.Count == 1) && leadingToEndTag[0].Kind() == SyntaxKind.DocumentationCommentExteriorTrivia)
                            {
                                newNodes[lastAddedIndex] = newNodes[lastAddedIndex].ReplaceToken(lastChild.AsToken(), SyntaxFactory.Token(SyntaxKind.None));

                                lastChild = newNodes[lastAddedIndex].ChildNodesAndTokens().Last();
                                if (lastChild.IsToken && lastChild.Kind() == SyntaxKind.XmlTextLiteralNewLineToken)
                                {
                                    newNodes[lastAddedIndex] = newNodes[lastAddedIndex].ReplaceToken(lastChild.AsToken(), SyntaxFactory.Token(SyntaxKind.None));
                                }
                            }
                        }

                        newNodes[lastAddedIndex] = newNodes[lastAddedIndex]
                            .AddTrailingTrivia(GeneratorUtilities.RemoveUnnecessaryTrivia(newTriviaToTransfer).RemoveIfOnlyWhitespace())
                            .AddTrailingTrivia(GeneratorUtilities.RemoveUnnecessaryTrivia(trailingTrivia).RemoveIfOnlyWhitespace());
                    }
                    else
                    {
                        // No node has survived yet, so the trivia waits for the next kept node.
                        triviaToTransfer = triviaToTransfer.AddRange(GeneratorUtilities.RemoveUnnecessaryTrivia(this.VisitList(node.GetLeadingTrivia())).RemoveIfOnlyWhitespace());
                    }
                }
                else if (newNodes != null)
                {
                    if (triviaToTransfer.Count > 0)
                    {
                        newNode = newNode.InsertLeadingTrivia(triviaToTransfer);
                        triviaToTransfer = SyntaxTriviaList.Empty;
                    }

                    newNodes.Add(newNode);
                }
            }

            // The list is rebuilt only if some element changed; otherwise the original list comes
            // back unchanged.
            if (newNodes != null)
                list = newNodes.Count == 0 ? SyntaxFactory.List<TNode>() : SyntaxFactory.List(newNodes);

            return list;
        }

        public override SyntaxToken VisitToken(SyntaxToken token)
        {
            var kind = token.Kind();
            // Plain comment text goes through the generator's literal update, and a new token is
            // built only when the text really changed.
            if (kind == SyntaxKind.XmlTextLiteralToken)
            {
                var oldText = token.Text;

                var newText = Generator.UpdateCommentLiteral(oldText);

                if (newText != oldText)
                    return SyntaxFactory.XmlTextLiteral(token.LeadingTrivia, newText, newText, token.TrailingTrivia);
            }

            return base.VisitToken(token);
        }

        public override SyntaxNode VisitXmlCrefAttribute(XmlCrefAttributeSyntax node)
        {
            // The base visit runs first so nested names are already renamed; the symbol is
            // resolved against the original node because visitedNode has no semantic model.
            var visitedNode = (XmlCrefAttributeSyntax)base.VisitXmlCrefAttribute(node);
            var cref = node.Cref;

            var symbol = Generator.GetSemanticModel(cref.SyntaxTree).GetSymbolInfo(cref).Symbol;

            CrefSyntax newCref;

			if (DocumentCommentUtilities.IsSeeAlso(node.Parent))
			{
                var propSymbol = symbol as IPropertySymbol;
				// Captures only on the first visit. When a preferred index is set, this call is
				// the see-also pass from VisitDocumentationCommentTrivia and must not capture
				// again.
				if (propSymbol != null && Generator.SplitProperties.Count > 0 && Generator.TempPreferredPropertyRenameIndex == null)
				{
					var splitPropInfo = Generator.GetSplitPropertyInfo(propSymbol, false);
					if (!splitPropInfo.IsDefaultOrEmpty)
						_splitPropertySeeAlsos.Add(Tuple.Create(propSymbol, splitPropInfo, node));
				}
			}

            if (symbol == null)
                return visitedNode;

            switch (symbol.Kind)
            {
                case SymbolKind.NamedType:
                    newCref = SyntaxFactory.TypeCref(Generator.QualifiedRenameVisitor.Visit(symbol));
                    break;
                case SymbolKind.Method:
                case SymbolKind.Field:
                case SymbolKind.Property:
                case SymbolKind.Event:
                {
                    var enclosingSymbol = Generator.GetSemanticModel(node.SyntaxTree).GetEnclosingSymbol(node.SpanStart);
                    // Inside the containing type the member gets an unqualified name; anywhere
                    // else it is fully qualified.
                    var memberType = (enclosingSymbol == null || !enclosingSymbol.Equals(symbol.ContainingType) ? Generator.QualifiedRenameVisitor : Generator.UnqualifiedRenameVisitor).Visit(symbol);

					var oldMember = visitedNode.Cref;

					// we need to reconstruct the qualified cref until we get to the member prefix
					//
					newCref = SyntaxFactory.NameMemberCref(memberType);
					// Walks down through qualified crefs to the member part, so any parameter list
					// and other parts of the original cref are kept.
					for (var cur = oldMember; cur != null; cur = (cur as QualifiedCrefSyntax)?.Member)
					{
						var nameCref = cur as NameMemberCrefSyntax;
						if (nameCref != null)
						{
							newCref = nameCref.WithName(memberType);
							break;
						}
						else if (!(cur is QualifiedCrefSyntax))
							break;
					}
					break;
                }
                default:
                    return visitedNode;
            }

            return visitedNode.WithCref(newCref);
        }

        public override SyntaxNode VisitXmlElement(XmlElementSyntax node)
        {
            if (node.StartTag != null)
            {
                var tagName = node.StartTag.Name.LocalName.Text;

                if (tagName == "para")
                {
                    var xmlContentString = node.Content.ToFullString();
                    // Whitespace, periods and comment exteriors are removed, so the boilerplate
                    // sentence matches however it is wrapped or punctuated.
                    string contentstrWithoutWhitespaces = xmlContentString.Replace(" ", "").Replace("\t", "").Replace("\r\n", "").Replace("\n", "").Replace("\r", "").Replace(".", "").Replace("///", "");

                    // A para holding only this sentence is removed.
                    if (contentstrWithoutWhitespaces != null && contentstrWithoutWhitespaces.Equals("Thisisadependencyproperty", StringComparison.CurrentCultureIgnoreCase))
                        return null;
                }

            }

            return base.VisitXmlElement(node);
        }

        /// <summary>
        /// Directive trivia is removed by returning null, and the disabled text between directives
        /// is removed in VisitTrivia.
        /// </summary>
        public override SyntaxNode VisitIfDirectiveTrivia(IfDirectiveTriviaSyntax node)
        {
            return null;
        }

        public override SyntaxNode VisitEndIfDirectiveTrivia(EndIfDirectiveTriviaSyntax node)
        {
            return null;
        }

        public override SyntaxNode VisitElseDirectiveTrivia(ElseDirectiveTriviaSyntax node)
        {
            return null;
        }

        public override SyntaxNode VisitRegionDirectiveTrivia(RegionDirectiveTriviaSyntax node)
        {
            return null;
        }

        public override SyntaxNode VisitEndRegionDirectiveTrivia(EndRegionDirectiveTriviaSyntax node)
        {
            return null;
        }

        /// <summary>
        /// Disabled text from inactive conditional branches becomes an empty trivia so it is not
        /// emitted.
        /// </summary>
        public override SyntaxTrivia VisitTrivia(SyntaxTrivia trivia)
        {
            if (trivia.Kind() == SyntaxKind.DisabledTextTrivia)
                return new SyntaxTrivia();

            return base.VisitTrivia(trivia);
        }

        #endregion // Base Class Overrides

        #region Methods

        /// <summary>
        /// Replaces all modifiers with a single public keyword, keeping the first modifier's
        /// leading trivia and the last one's trailing trivia without whitespace.
        /// </summary>
        protected static SyntaxTokenList CreatePublicModifiers(SyntaxTokenList modifiers)
        {
            if (modifiers.Count <= 0)
                return PublicTokenList;

            return SyntaxFactory.TokenList(
                SyntaxFactory.Token(modifiers.First().LeadingTrivia, SyntaxKind.PublicKeyword, modifiers.Last().TrailingTrivia.RemoveWhitespaceTrivia()));
        }

		protected static SyntaxTokenList CreatePublicPartialModifiers(SyntaxTokenList modifiers)
		{
			if (modifiers.Count <= 0)
				return PublicPartialTokenList;

			return SyntaxFactory.TokenList(
				SyntaxFactory.Token(modifiers.First().LeadingTrivia, SyntaxKind.PublicKeyword, SyntaxFactory.TriviaList()),
				SyntaxFactory.Token(SyntaxFactory.TriviaList(), SyntaxKind.PartialKeyword, modifiers.Last().TrailingTrivia.RemoveWhitespaceTrivia()));
		}

		#endregion // Methods

		#region Member Variables

        /// <summary>
        /// Shared templates used when there are no modifiers to take trivia from, ending in a space
        /// so the keyword stays apart from what follows.
        /// </summary>
        static readonly SyntaxTriviaList TrailingTriviaSpace = SyntaxFactory.TriviaList(SyntaxFactory.Space);
        static readonly SyntaxToken PublicToken = SyntaxFactory.Token(default(SyntaxTriviaList), SyntaxKind.PublicKeyword, TrailingTriviaSpace);
        static readonly SyntaxToken PartialToken = SyntaxFactory.Token(default(SyntaxTriviaList), SyntaxKind.PartialKeyword, TrailingTriviaSpace);
        static readonly SyntaxTokenList PublicTokenList = SyntaxFactory.TokenList(PublicToken);
        static readonly SyntaxTokenList PublicPartialTokenList = SyntaxFactory.TokenList(PublicToken, PartialToken);

        #endregion // Member Variables
    }
}
