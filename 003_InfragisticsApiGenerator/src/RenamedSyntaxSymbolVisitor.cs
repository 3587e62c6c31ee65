/*
 * Emits type syntax that substitutes the generator's names for types it tracks. Member names
 * always come from the generator. Tracked named types become info.Name, qualified by
 * info.Namespace when the visitor uses qualified names, with each type argument renamed
 * recursively through this same visitor. Types the generator does not track fall back to the base
 * visitor.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    internal class RenamedSyntaxSymbolVisitor : SyntaxSymbolVisitor
    {
        private readonly ApiGenerator _info;
        internal RenamedSyntaxSymbolVisitor(ApiGenerator info, bool useQualifiedNames)
            : base(useQualifiedNames)
        {
            this._info = info;
        }

        protected override SimpleNameSyntax GetMemberName(ISymbol symbol)
        {
            return _info.GetMemberName(symbol);
        }

        public override TypeSyntax VisitNamedType(INamedTypeSymbol symbol)
        {
            GeneratorTypeInfo info;
            if (_info.TryGetTypeInfo(symbol, out info))
            {
                TypeSyntax[] typeArgumentSyntax = null;

                if (symbol.TypeArguments.Length > 0)
                {
                    typeArgumentSyntax = new TypeSyntax[symbol.TypeArguments.Length];
                    for (var i = 0; i < typeArgumentSyntax.Length; i++)
                    {
                        // Visiting through this visitor renames nested tracked type arguments as
                        // well, such as the T in List<T>.
                        typeArgumentSyntax[i] = this.Visit(symbol.TypeArguments[i]);
                    }
                }

                return GeneratorUtilities.GetNamedType(
                    info.Name,
                    this.UseQualifiedNames ? info.Namespace : null,
                    typeArgumentSyntax);
            }
            else
            {
                // Untracked types are emitted as the base visitor writes them.
                return base.VisitNamedType(symbol);
            }
        }
    }
}
