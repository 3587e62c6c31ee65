/*
 * Groups one or more generated member declarations under a name and can wrap them in a
 * conditional-compilation block. WithIfDef puts an #if directive before the first member and an
 * #endif after the last, then returns a new item that records the condition. ToString prints the
 * name, then the text of each member.
 */
using Microsoft.CodeAnalysis;

using Microsoft.CodeAnalysis.CSharp;

using Microsoft.CodeAnalysis.CSharp.Syntax;

using System;


using System.Linq;

using System.Text;

namespace Infragistics.ApiGenerator
{
    public class MemberDeclarationItem
    {
        internal readonly SyntaxList<MemberDeclarationSyntax> Members;

        internal readonly string Name;

        internal readonly ExpressionSyntax CompilationConstant;

        public MemberDeclarationItem(string name, MemberDeclarationSyntax member, ExpressionSyntax compilationConstant = null) : this(name, SyntaxFactory.SingletonList(member), compilationConstant)
        {
        }

        public MemberDeclarationItem(string name, SyntaxList<MemberDeclarationSyntax> members, ExpressionSyntax compilationConstant = null)
        {
            Name = name;
            Members = members;
            CompilationConstant = compilationConstant;
        }

        internal MemberDeclarationItem WithIfDef(string constant)
        {
            // A null or empty constant returns the same item with no directive added.
            if (string.IsNullOrEmpty(constant))
            {
                return this;
            }

            return WithIfDef(SyntaxFactory.IdentifierName(constant));
        }

        internal MemberDeclarationItem WithIfDef(ExpressionSyntax constant)
        {
            if (constant == null)
            {
                return this;
            }

            var originalMembers = Members;

            // First() throws if Members is empty.
            var newMembers = originalMembers.Replace(originalMembers.First(), GeneratorUtilities.InsertLeadingTrivia(originalMembers.First(), GeneratorUtilities.CreateIfDirective(constant)));

            // Last() is taken from newMembers, so a single member that already received the #if
            // also gets the #endif.
            newMembers = newMembers.Replace(newMembers.Last(), GeneratorUtilities.AddTrailingTrivia(newMembers.Last(), GeneratorUtilities.CreateEndIfDirective()));

            // The original item is not changed, since its fields are readonly and SyntaxList is
            // immutable.
            return new MemberDeclarationItem(Name, newMembers, constant);
        }

        public override string ToString()
        {
            var builder = new StringBuilder();

            builder.Append(Name);

            builder.Append(Environment.NewLine);

            foreach (var member in Members)
            {
                // Each member's text is placed on its own line, after the name.
                builder.AppendLine(member.ToString());
            }

            return builder.ToString();
        }
    }
}
