/*
 * Turns the documentation comment attached to a node into plain text holding only what sits inside
 * its summary element. GetDocumentComment reuses one walker per thread, resets its buffer and
 * counter, walks the structured trivia in the node's leading trivia, then trims whitespace from
 * both ends. During the walk, start and end tags move a depth counter, and text and cref visits
 * append only while that counter is above zero.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Generic;
using System.Text;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Helper class rewrites a document comment as a string.
    /// </summary>
    internal class DocumentCommentToStringWriter : CSharpSyntaxWalker
    {
        #region Member Variables

        // We were encountering StackOverFlowException's when calling GetDocumentComment, and 
        // though possibly that is a bug in Roslyn apparently something is changing in their
        // latest builds that seems to have broken our async processing.
        // Until we fix it better this should avoid the stakoverflow.
        //
        [ThreadStatic]
        private static DocumentCommentToStringWriter _instance;

        private StringBuilder _sb;

        private ApiGenerator _generator;

        /// <summary>
        /// Depth of open summary elements; anything visited while this is zero is skipped.
        /// </summary>
        private int _summaryTagCounter;

        #endregion // Member Variables

        #region Constructor

        /// <summary>
        /// Node depth means tokens are not visited on their own, so VisitXmlText reads its text
        /// tokens directly.
        /// </summary>
        private DocumentCommentToStringWriter()
            : base(SyntaxWalkerDepth.Node)
        {
            _sb = new StringBuilder();
        }

        #endregion // Constructor

        #region Base Class Overrides

        public override void VisitXmlText(XmlTextSyntax node)
        {
            if (_summaryTagCounter > 0)
            {
                foreach (var token in node.TextTokens)
                    _sb.Append(token.Text);
            }
        }

        /// <summary>
        /// Append calls ToString on the name, which gives its text without surrounding trivia.
        /// </summary>
        public override void VisitNameMemberCref(NameMemberCrefSyntax node)
        {
            if(_summaryTagCounter > 0)
                _sb.Append(node.Name);
        }

        public override void VisitTypeCref(TypeCrefSyntax node)
        {
            if (_summaryTagCounter > 0)
                _sb.Append(node.Type);
        }

        public override void VisitXmlElementStartTag(XmlElementStartTagSyntax node)
        {
            if (DocumentCommentUtilities.IsSummary(node))
                _summaryTagCounter++;

            base.VisitXmlElementStartTag(node);
        }

        /// <summary>
        /// Counting on the start tag before its children and uncounting on the end tag after them
        /// keeps every child of the summary inside the counted range.
        /// </summary>
        public override void VisitXmlElementEndTag(XmlElementEndTagSyntax node)
        {
            base.VisitXmlElementEndTag(node);

            if (DocumentCommentUtilities.IsSummary(node))
                _summaryTagCounter--;
        }

        #endregion // Base Class Overrides

        #region Methods

        public static string GetDocumentComment(SyntaxNode node, ApiGenerator generator)
        {
            if (_instance == null)
                _instance = new DocumentCommentToStringWriter();

            var oldGenerator = _instance._generator;
            // The buffer and counter are reset because the same instance serves every call on this
            // thread.
            var sb = _instance._sb;
            sb.Clear();
            _instance._summaryTagCounter = 0;
            
            _instance._generator = generator;

            foreach (var trivia in node.GetLeadingTrivia())
            {
                _instance.Visit(trivia.GetStructure());
            }

            _instance._generator = oldGenerator;

            // Strips leading whitespace: for "  a b" the first non-whitespace is at 2, so two
            // characters are removed. If every character is whitespace the loop never breaks and
            // nothing is removed, which the next check turns into an empty string.
            for (int i = 0; i < sb.Length; i++)
            {
                if (char.IsWhiteSpace(sb[i]))
                    continue;

                if (i > 0)
                    sb.Remove(0, i);

                break;
            }

            if (sb.Length == 0 || char.IsWhiteSpace(sb[0]))
                return string.Empty;

            // Strips trailing whitespace: for "a b \n" the last non-whitespace is 'b' at 2, so the
            // two characters after it are removed, giving "a b".
            for (int i = sb.Length - 1; i >= 0; i--)
            {
                if (char.IsWhiteSpace(sb[i]))
                    continue;

                if (i < sb.Length - 1)
                    sb.Remove(i + 1, sb.Length - i - 1);

                break;
            }

            return sb.ToString();
        }

        #endregion // Methods
    }
}
