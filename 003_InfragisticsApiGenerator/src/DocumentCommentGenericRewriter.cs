using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Helper class for DocumentCommentRewriter - identifies and fixes a generic rename scenario where
    /// the element we're renaming contains generic items and was renamed to another type that also has
    /// generics. In this case the braces around the type parameter lists will not be renamed. Ideally
    /// we'd correctly identify which ones need renaming, but since that can be done by hand in the few
    /// cases it'd actually arise this rewriter will just identify all type parameter lists in a doc 
    /// comment and they're turned into <>'s.
    /// </summary>
    internal class DocumentCommentGenericRewriter : CSharpSyntaxRewriter
    {
        /// <summary>
        /// Stateless, so one shared instance is reused for every comment.
        /// </summary>
        internal static readonly DocumentCommentGenericRewriter Instance = new DocumentCommentGenericRewriter();

        public DocumentCommentGenericRewriter()
            : base(visitIntoStructuredTrivia: true)
        {

        }

        /// <summary>
        /// In a cref, type arguments are written with braces, so the tokens keep braces as text and
        /// angle brackets as the value. For example, List&lt;T&gt; appears as List{T}.
        /// </summary>
        static SyntaxToken LessThan = SyntaxFactory.Token(default(SyntaxTriviaList), SyntaxKind.LessThanToken, "{", "<", default(SyntaxTriviaList));
        static SyntaxToken GreaterThan = SyntaxFactory.Token(default(SyntaxTriviaList), SyntaxKind.GreaterThanToken, "}", ">", default(SyntaxTriviaList));

        /// <summary>
        /// Every type argument list in the comment is forced to brace syntax, whether or not it was
        /// renamed.
        /// </summary>
        public override SyntaxNode VisitTypeArgumentList(TypeArgumentListSyntax node)
        {
            return ((TypeArgumentListSyntax)base.VisitTypeArgumentList(node))
                .WithLessThanToken(LessThan)
                .WithGreaterThanToken(GreaterThan);
        }
    }
}
