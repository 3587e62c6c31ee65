/*
 * Fills numbered placeholders in documentation comment text from a replacement array: each XML
 * text token is passed through string.Format, and only tokens whose text changes are rebuilt,
 * keeping their trivia. One instance is reused per thread, and both Replace overloads set the
 * array for the walk and restore the previous one in a finally block, even when formatting throws.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;

namespace Infragistics.ApiGenerator
{
    internal class DocumentCommentTokenRewriter : CSharpSyntaxRewriter
    {
        #region Member Variables

        [ThreadStatic]
        private static DocumentCommentTokenRewriter _instance;

        private string[] _replacements;

        #endregion // Member Variables

        #region Constructor

        private DocumentCommentTokenRewriter()
            : base(visitIntoStructuredTrivia:true)
        {

        }

        #endregion // Constructor

        #region Base Class Overrides

        public override SyntaxToken VisitToken(SyntaxToken token)
		{
			var kind = token.Kind();

			if (kind == SyntaxKind.XmlTextLiteralToken)
			{
				var oldText = token.Text;

				// For "Gets the {0} width." with ["Column"] this gives "Gets the Column width."; a
				// brace that is not a valid placeholder, or an index past the array's end, makes
				// string.Format throw a FormatException.
				var newText = string.Format(oldText, _replacements);

				if (newText != oldText)
					return SyntaxFactory.XmlTextLiteral(token.LeadingTrivia, newText, newText, token.TrailingTrivia);
			}

			return base.VisitToken(token);
		}

        #endregion // Base Class Overrides
        
        #region Methods

        public static SyntaxTriviaList Replace(SyntaxTriviaList list, string[] replacements)
        {
            if (_instance == null)
                _instance = new DocumentCommentTokenRewriter();

			var oldArgs = _instance._replacements;
			_instance._replacements = replacements;

			try
			{
				return _instance.VisitList(list);
			}
			finally
			{
				_instance._replacements = oldArgs;
			}
		}

		public static T Replace<T>(T node, string[] replacements) where T : SyntaxNode
		{
			if (_instance == null)
				_instance = new DocumentCommentTokenRewriter();

			var oldArgs = _instance._replacements;
			_instance._replacements = replacements;

            try
            {
                return (T)_instance.Visit(node);
            }
            finally
            {
                _instance._replacements = oldArgs;
            }
        }

		#endregion // Methods
	}
}
