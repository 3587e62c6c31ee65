/*
 * Builds Roslyn syntax for XML documentation comments and checks the tag names of existing comment
 * elements. Two shared tokens, a line break and a "/// " line prefix, are wrapped once into static
 * text nodes that every builder reuses. CreateSingleLineComment starts a comment holding a
 * summary. AddParam, AddReturns and AddSeeAlso then each append one more line to it.
 * CreateLiteral, CreateSee and CreateParamRef make inline content to pass into those builders, and
 * the IsSeeAlso and IsSummary overloads test element names.
 */
using System;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Helpers for building XML documentation comment syntax.
    /// </summary>
    public static class DocumentCommentUtilities
    {
        /// <summary>
        /// Line-break token built from Environment.NewLine, so generated comments use the running
        /// platform's line ending; the same string serves as both the token's text and its value.
        /// </summary>
        private static readonly SyntaxToken XmlNewLine = SyntaxFactory.XmlTextNewLine(
            SyntaxTriviaList.Empty, 
            Environment.NewLine, 
            Environment.NewLine, 
            SyntaxTriviaList.Empty);

        /// <summary>
        /// The "///" is carried as documentation-comment exterior trivia rather than as text, so
        /// the token's own text and value are just the single space after the slashes.
        /// </summary>
        private static readonly SyntaxToken XmlSlashesWithSpace = SyntaxFactory.XmlTextLiteral(
            SyntaxFactory.TriviaList(SyntaxFactory.DocumentationCommentExterior("///")), 
            " ", 
            " ", 
            SyntaxTriviaList.Empty);

        /// <summary>
        /// Static initializers run in textual order, so this field must stay below XmlNewLine;
        /// moved above it, it would wrap the token before that field is assigned.
        /// </summary>
        private static readonly XmlNodeSyntax XmlNewLineTextNode = SyntaxFactory.XmlText(SyntaxFactory.TokenList(XmlNewLine));

        private static readonly XmlNodeSyntax XmlSlashesWithSpaceTextNode = SyntaxFactory.XmlText(SyntaxFactory.TokenList(XmlSlashesWithSpace));

        /// <summary>
        /// Produces the element param with a name attribute holding parameterName and the given
        /// nodes as content. The leading space on the attribute name keeps it apart from the tag
        /// name in the printed text. The input comment is immutable, so callers must keep the
        /// returned node.
        /// </summary>
        public static DocumentationCommentTriviaSyntax AddParam(this DocumentationCommentTriviaSyntax comment, string parameterName, params XmlNodeSyntax[] paramElements)
        {
            var paramElement = SyntaxFactory.XmlElement(
                SyntaxFactory.XmlElementStartTag(
                    SyntaxFactory.XmlName("param"))
                    .WithAttributes(
                        SyntaxFactory.SingletonList(
                            (XmlAttributeSyntax)SyntaxFactory.XmlNameAttribute(
                                SyntaxFactory.XmlName(
                                    "name").AddLeadingTrivia(SyntaxFactory.Space), 
                                SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken), 
                                parameterName, 
                                SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken)))), 
                                SyntaxFactory.XmlElementEndTag(
                                    SyntaxFactory.XmlName("param"))).WithContent(SyntaxFactory.List(paramElements));

            // Prefix, element, then line break, so each appended element takes exactly one comment
            // line; the same three-part pattern is used by AddReturns and AddSeeAlso.
            return comment.AddContent(XmlSlashesWithSpaceTextNode, paramElement, XmlNewLineTextNode);
        }

        /// <summary>
        /// Same shape as AddParam but with no attributes; calling it with no nodes yields an empty
        /// returns element.
        /// </summary>
        public static DocumentationCommentTriviaSyntax AddReturns(this DocumentationCommentTriviaSyntax comment, params XmlNodeSyntax[] returnElements)
        {
            var returnElement = SyntaxFactory.XmlElement(
                    SyntaxFactory.XmlElementStartTag(
                    SyntaxFactory.XmlName("returns")),
                    SyntaxFactory.XmlElementEndTag(
                    SyntaxFactory.XmlName("returns"))).WithContent(SyntaxFactory.List(returnElements));

            return comment.AddContent(XmlSlashesWithSpaceTextNode, returnElement, XmlNewLineTextNode);
        }

        /// <summary>
        /// Appends a self-closing seealso line whose cref is the given syntax, reusing the helper
        /// that CreateSee also calls.
        /// </summary>
        public static DocumentationCommentTriviaSyntax AddSeeAlso(this DocumentationCommentTriviaSyntax comment, CrefSyntax cref)
        {
            return comment.AddContent(XmlSlashesWithSpaceTextNode, CreateEmptyCrefElement("seealso", cref), XmlNewLineTextNode);
        }

        /// <summary>
        /// Shared by CreateSee and AddSeeAlso; the element name is the only difference between
        /// them. The cref identifier gets a leading space so the output reads as the element name,
        /// a space, then cref="...".
        /// </summary>
        private static XmlNodeSyntax CreateEmptyCrefElement(string xmlElementName, CrefSyntax cref)
        {
            var emptyCrefElement = SyntaxFactory.XmlEmptyElement(
                    SyntaxFactory.XmlName(xmlElementName)).WithAttributes(
                    SyntaxFactory.SingletonList(
                        (XmlAttributeSyntax)SyntaxFactory.XmlCrefAttribute(
                            SyntaxFactory.XmlName(
                                SyntaxFactory.Identifier(
                                SyntaxFactory.TriviaList(SyntaxFactory.Space),
                                "cref",
                                SyntaxFactory.TriviaList()
                                )),
                                SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken),
                                cref,
                                SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken))));

            return emptyCrefElement;
        }

        /// <summary>
        /// Counterpart of CreateEmptyCrefElement for name attributes; currently reached only
        /// through CreateParamRef.
        /// </summary>
        private static XmlNodeSyntax CreateEmptyNameElement(string xmlElementName, string identifier)
        {
            var emptyNameElement = SyntaxFactory.XmlEmptyElement(
                        SyntaxFactory.XmlName(xmlElementName)).WithAttributes(
                        SyntaxFactory.SingletonList(
                            (XmlAttributeSyntax)SyntaxFactory.XmlNameAttribute(
                                SyntaxFactory.XmlName(
                                    SyntaxFactory.Identifier(
                                    SyntaxFactory.TriviaList(SyntaxFactory.Space),
                                    "name",
                                    SyntaxFactory.TriviaList()
                                    )),
                                    SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken),
                                    identifier,
                                    SyntaxFactory.Token(SyntaxKind.DoubleQuoteToken))));

            return emptyNameElement;
        }

        /// <summary>
        /// The string is placed unchanged as both the literal's text and value, so whatever it
        /// contains is printed into the comment exactly as given.
        /// </summary>
        public static XmlTextSyntax CreateLiteral(string value)
        {
            return SyntaxFactory.XmlText(
                SyntaxFactory.TokenList(
                    SyntaxFactory.XmlTextLiteral(
                        SyntaxTriviaList.Empty, 
                        value, 
                        value, 
                        SyntaxTriviaList.Empty)));
        }

        public static XmlNodeSyntax CreateParamRef(string identifier)
        {
            return CreateEmptyNameElement("paramref", identifier);
        }

        /// <summary>
        /// The summary content is wrapped by a line break plus prefix on each side, so it sits on
        /// its own line. Several nodes are placed side by side with no separator; for example,
        /// CreateLiteral("Gets ") followed by CreateSee(x) prints as one line "/// Gets &lt;see
        /// cref=.../&gt;".
        /// </summary>
        public static DocumentationCommentTriviaSyntax CreateSingleLineComment(params XmlNodeSyntax[] summaryElements)
        {
            var summaryElement = SyntaxFactory.XmlElement(
                SyntaxFactory.XmlElementStartTag(SyntaxFactory.XmlName("summary")),
                SyntaxFactory.XmlElementEndTag(SyntaxFactory.XmlName("summary")))
                .WithContent(SyntaxFactory.List(new[] { XmlNewLineTextNode, XmlSlashesWithSpaceTextNode }))
                .AddContent(summaryElements.ToArray())
                .AddContent(new[] { XmlNewLineTextNode, XmlSlashesWithSpaceTextNode });

            // Produces "/// <summary>", a line break, "/// " plus the given content, another
            // break, "/// </summary>" and a trailing break, so the trivia ends at a line end and
            // the member it is attached to starts on its own line.
            return SyntaxFactory.DocumentationCommentTrivia(
                SyntaxKind.SingleLineDocumentationCommentTrivia, 
                SyntaxFactory.List(
                    new[]
                    { 
                        XmlSlashesWithSpaceTextNode, 
                        summaryElement, 
                        XmlNewLineTextNode
                    }));
        }

        public static XmlNodeSyntax CreateSee(CrefSyntax cref)
        {
            return CreateEmptyCrefElement("see", cref);
        }

        /// <summary>
        /// Only start tags and self-closing elements are recognised; an end tag, any other node
        /// kind, or null gives false.
        /// </summary>
        public static bool IsSeeAlso(SyntaxNode node)
        {
            if (node != null)
            {
                switch (node.Kind())
                {
                    case SyntaxKind.XmlElementStartTag:
                        return IsSeeAlso(((XmlElementStartTagSyntax)node).Name);
                    case SyntaxKind.XmlEmptyElement:
                        return IsSeeAlso(((XmlEmptyElementSyntax)node).Name);
                }
            }

            return false;
        }

        public static bool IsSeeAlso(XmlNameSyntax elementName)
        {
            // Only the local name is compared, so any prefix on the element name is not part of
            // the test.
            return Roslyn.Utilities.DocumentationCommentXmlNames.ElementEquals(elementName.LocalName.Text, "seealso");
        }

        /// <summary>
        /// Unlike IsSeeAlso, this also matches an end tag, so either half of a summary element's
        /// tag pair is recognised; null and other node kinds give false.
        /// </summary>
        public static bool IsSummary(SyntaxNode node)
        {
            if (node != null)
            {
                switch (node.Kind())
                {
                    case SyntaxKind.XmlElementStartTag:
                        return IsSummary(((XmlElementStartTagSyntax)node).Name);
                    case SyntaxKind.XmlElementEndTag:
                        return IsSummary(((XmlElementEndTagSyntax)node).Name);
                    case SyntaxKind.XmlEmptyElement:
                        return IsSummary(((XmlEmptyElementSyntax)node).Name);
                }
            }

            return false;
        }

        public static bool IsSummary(XmlNameSyntax elementName)
        {
            return Roslyn.Utilities.DocumentationCommentXmlNames.ElementEquals(elementName.LocalName.Text, "summary");
        }
    }
}
