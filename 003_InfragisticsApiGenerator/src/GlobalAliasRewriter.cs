/*
 * Rewrites each alias-qualified name, such as `global::System` inside `global::System.String`, to
 * its bare right-hand name when that name binds to the same symbol information at the same spot.
 * Any other alias-qualified name is left as written. The compilation comes from the constructor's
 * callback, is built on the first lookup, and is then reused together with a semantic-model cache.
 */
using System;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;

using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Simplification;
using SyntaxFactory = Microsoft.CodeAnalysis.CSharp.SyntaxFactory;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Rewrites global aliases to be the actual names
    /// </summary>
    internal class GlobalAliasRewriter : CSharpSyntaxRewriter
    {
        private readonly Func<Compilation> _createCompilationCallback;
        private Compilation _compilation;
        private SemanticModelCache _semanticModelCache;

        /// <summary>
        /// The callback is only stored here, and `base(false)` keeps the rewriter out of structured
        /// trivia such as documentation comments.
        /// </summary>
        internal GlobalAliasRewriter(Func<Compilation> createCompilationCallback)
            : base(false)
        {
            _createCompilationCallback = createCompilationCallback;
        }

        public override SyntaxNode VisitAliasQualifiedName(AliasQualifiedNameSyntax node)
        {
            // Names carrying the simplifier's special-type annotation are returned unchanged,
            // without any binding.
            if (node.HasAnnotation(Simplifier.SpecialTypeAnnotation))
                return node;

            var model = this.GetSemanticModel(node);

            var symbolInfo = model.GetSymbolInfo(node);

            var replacementName = GeneratorUtilities.AddTrailingTrivia(
                node.Name, SyntaxFactory.CarriageReturn);

            // The bare name is bound speculatively as a type or namespace at the start of the
            // original node, so the lookup sees the same usings and enclosing scopes.
            var replacementSymbolInfo = model.GetSpeculativeSymbolInfo(
                node.SpanStart,
                (ExpressionSyntax)replacementName,
                SpeculativeBindingOption.BindAsTypeOrNamespace);

            // check if we can bind the unadulterated type reference
            bool bindingIsEquivalent = symbolInfo.Equals(replacementSymbolInfo);

            // The alias is dropped only when both bindings agree. For `global::System`, this
            // yields `System`.
            if (bindingIsEquivalent)
            {
                return node.Name;
            }

            return node;
        }

        private SemanticModel GetSemanticModel(SyntaxNode node)
        {
            // The compilation and the cache are created together on the first call and shared by
            // every later node.
            if (_compilation == null)
            {
                _compilation = _createCompilationCallback.Invoke();
                _semanticModelCache = new SemanticModelCache(_compilation);
            }

            // use the semantic model cache since creating a semantic model
            // is quite expensive.
            return _semanticModelCache.GetSemanticModel(node.SyntaxTree);
        }
    }
}
