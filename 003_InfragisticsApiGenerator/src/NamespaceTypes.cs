/*
 * Collects generated member declarations by namespace name and then turns them into syntax nodes.
 * Add files each declaration into a list kept per namespace, and CreateNodes emits the namespaces
 * in key order, with each namespace's types sorted by identifier text. Types with no namespace are
 * returned as top-level nodes rather than inside a namespace declaration.
 */
using System.Collections.Generic;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis;
using System.Linq;

namespace Infragistics.ApiGenerator
{
    internal class NamespaceTypes
    {
        /// <summary>
        /// Keyed by namespace name, with the empty string standing for the global namespace; each
        /// list keeps its declarations in the order they were added until CreateNodes sorts them.
        /// </summary>
        private Dictionary<string, List<MemberDeclarationSyntax>> namespaces;

        internal NamespaceTypes()
        {
            namespaces = new Dictionary<string, List<MemberDeclarationSyntax>>();
        }

        internal int NamespaceCount
        {
            get { return namespaces.Count; }
        }

        internal void Add(string @namespace, MemberDeclarationSyntax type)
        {
            // A null namespace is stored under the empty key, so null and "" land in one bucket
            // that CreateNodes emits without a wrapper.
            if (@namespace == null)
                @namespace = string.Empty;

            List<MemberDeclarationSyntax> namespaceList;
            if (!namespaces.TryGetValue(@namespace, out namespaceList))
            {
                namespaces[@namespace] = namespaceList = new List<MemberDeclarationSyntax>();
            }

            namespaceList.Add(type);
        }

        internal IList<SyntaxNode> CreateNodes()
        {
            var nodes = new List<SyntaxNode>();
            foreach (var namespaceEntry in this.namespaces.OrderBy(p => p.Key))
            {
                var types = namespaceEntry.Value.OrderBy((MemberDeclarationSyntax t) => ( GeneratorUtilities.GetIdentifier(t).Text));
                // The empty key sorts before any other name, so global types come first in the
                // result, ahead of every namespace declaration.
                if (namespaceEntry.Key.Length == 0)
                {
                    nodes.AddRange(types);
                }
                else
                {
                    nodes.Add(
                        SyntaxFactory.NamespaceDeclaration(SyntaxFactory.ParseName(namespaceEntry.Key))
                        .WithMembers(SyntaxFactory.List<MemberDeclarationSyntax>(types)));
                }
            }
            return nodes;
        }
    }
}
