/*
 * Collects the cref syntax nodes found in attributes of seealso elements within a node's leading
 * documentation comments. GetSeeAlsos walks each leading trivia. Element visits look only at start
 * tags, and only a start tag or empty element that DocumentCommentUtilities.IsSeeAlso accepts has
 * its attributes visited, where cref attributes are recorded. Other nodes reach the base visitor
 * and are ignored. One visitor per thread is reused, and its list is cleared on each call.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System.Collections.Generic;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Traverses the document comments of a file and resolves the cref attributes within see also elements.
    /// This is necessary in part because decendents do not override parent document comments.
    /// </summary>
    internal class DocumentCommentSeeAlsoVisitor : CSharpSyntaxVisitor
    {
        private List<CrefSyntax> _crefs;

        private bool _isWithinSeeAlso;

        /// <summary>
        /// ThreadStatic gives each thread its own instance, so concurrent calls on different
        /// threads do not share the list; the field starts null on each thread, hence the lazy
        /// creation below.
        /// </summary>
        [System.ThreadStatic]
        private static DocumentCommentSeeAlsoVisitor _instance;

        private DocumentCommentSeeAlsoVisitor()
        {
            _crefs = new List<CrefSyntax>();
        }

        public static CrefSyntax[] GetSeeAlsos(SyntaxNode node)
        {
            if (_instance == null)
            {
                _instance = new DocumentCommentSeeAlsoVisitor();
            }

            // The list still holds the previous call's results, so it must be cleared before
            // collecting.
            _instance._crefs.Clear();
            foreach (var trivia in node.GetLeadingTrivia())
            {
                // Trivia that is not structured returns null from GetStructure, which the
                // visitor's Visit ignores.
                _instance.Visit(trivia.GetStructure());
            }

            // ToArray copies the results, so later calls that clear the list do not alter the
            // returned array.
            return _instance._crefs.ToArray();
        }

        private void TraverseSeeAlso(SyntaxList<XmlAttributeSyntax> attributes)
        {
            bool wasWithinSeeAlso = _isWithinSeeAlso;
            _isWithinSeeAlso = true;

            try
            {
                foreach (var attribute in attributes)
                {
                    Visit(attribute);
                }
            }
            finally
            {
                _isWithinSeeAlso = wasWithinSeeAlso;
            }
        }

        public override void VisitDocumentationCommentTrivia(DocumentationCommentTriviaSyntax node)
        {
            foreach (var child in node.ChildNodes())
            {
                Visit(child);
            }
        }

        /// <summary>
        /// Records every cref attribute visited, in document order; only seealso attributes reach
        /// this method.
        /// </summary>
        public override void VisitXmlCrefAttribute(XmlCrefAttributeSyntax node)
        {
            this._crefs.Add(node.Cref);
        }

        /// <summary>
        /// Content between the tags is not visited, so nested elements inside any element are never
        /// examined.
        /// </summary>
        public override void VisitXmlElement(XmlElementSyntax node)
        {
            Visit(node.StartTag);
        }

        public override void VisitXmlElementStartTag(XmlElementStartTagSyntax node)
        {
            if (DocumentCommentUtilities.IsSeeAlso(node.Name))
            {
                TraverseSeeAlso(node.Attributes);
            }
        }

        public override void VisitXmlEmptyElement(XmlEmptyElementSyntax node)
        {
            if (DocumentCommentUtilities.IsSeeAlso(node.Name))
            {
                TraverseSeeAlso(node.Attributes);
            }
        }
    }
}
