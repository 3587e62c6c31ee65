/*
 * Builds Roslyn type syntax that names a given symbol, for use wherever generated code must refer
 * to a type or member. Types, arrays and pointers recurse through their element, containing or
 * argument symbols. Namespaces are reached only through a named type's container. Members are
 * named as their containing type plus their own name. The one flag chooses between bare simple
 * names and fully qualified chains. In qualified mode, a type in the global namespace gets a
 * global:: prefix.
 */
using System.Collections.Generic;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;

namespace Infragistics.ApiGenerator
{
    internal class SyntaxSymbolVisitor : SymbolVisitor<TypeSyntax>
   {
     /// <summary>
     /// When true, names carry their containing type and namespace chain. When false, only the
     /// simple name is produced, and a named type never visits its namespace.
     /// </summary>
     protected readonly bool UseQualifiedNames;

     /// <summary>
     /// These are shared instances; the visitor keeps no state besides the flag, so one instance
     /// can serve any number of calls.
     /// </summary>
     internal static readonly SyntaxSymbolVisitor DefaultWithoutQualifiers = new SyntaxSymbolVisitor(false);
     internal static readonly SyntaxSymbolVisitor DefaultWithQualifiers = new SyntaxSymbolVisitor(true);

     internal SyntaxSymbolVisitor(bool useQualifiedNames)
         : base()
     {
         this.UseQualifiedNames = useQualifiedNames;
     }

     public override TypeSyntax Visit(ISymbol symbol)
     {
       return base.Visit(symbol);
     }

       #region Visit methods

       public override TypeSyntax VisitArrayType(IArrayTypeSymbol symbol)
       {
           // There is one omitted size per dimension inside a single specifier, so a rank-2 array
           // renders as T[,] rather than T[][].
           ExpressionSyntax[] omittedExpressions = new ExpressionSyntax[symbol.Rank];
           for(int i = 0; i < omittedExpressions.Length; i++)
           {
               omittedExpressions[i] = SyntaxFactory.OmittedArraySizeExpression();
           }

           var typeName = this.Visit(symbol.ElementType);
           return SyntaxFactory.ArrayType(typeName)
               .WithRankSpecifiers(
               SyntaxFactory.SingletonList(
                   SyntaxFactory.ArrayRankSpecifier(
                       SyntaxFactory.SeparatedList<ExpressionSyntax>(omittedExpressions))));
       }

       public override TypeSyntax VisitEvent(IEventSymbol symbol)
       {
           var memberSymbol = symbol;

           // In unqualified mode the parent is null, so only the member's own name comes back.
           var parentName = GetParentName(memberSymbol);
           var memberName = GetMemberName(symbol);

           if (parentName == null)
             return memberName;

           return SyntaxFactory.QualifiedName(parentName, memberName);
       }

       public override TypeSyntax VisitField(IFieldSymbol symbol)
       {
           var memberSymbol = symbol;

           var parentName = GetParentName(memberSymbol);
           var memberName = GetMemberName(symbol);

           if (parentName == null)
             return memberName;

           return SyntaxFactory.QualifiedName(parentName, memberName);
       }

       public override TypeSyntax VisitNamespace(INamespaceSymbol symbol)
       {
           // Returning null for the global namespace ends the recursion. The outermost named
           // namespace therefore becomes a plain identifier, and System.Collections yields
           // QualifiedName(System, Collections).
           if (symbol.IsGlobalNamespace)
               return null;

           NameSyntax containingSyntax = (NameSyntax)this.Visit(symbol.ContainingNamespace);
           var localName = SyntaxFactory.IdentifierName(symbol.Name);

           // In unqualified mode only the last segment of the namespace is returned.
           if (this.UseQualifiedNames && containingSyntax != null)
               return SyntaxFactory.QualifiedName(containingSyntax, localName);

           return localName;
       }

       public override TypeSyntax VisitNamedType(INamedTypeSymbol symbol)
       {
           // A nested type is qualified by its containing type, which is visited recursively and
           // carries its own chain. The cast holds because the named-type and namespace visits
           // return only name syntax or null.
           var containingSyntax = this.UseQualifiedNames ? (NameSyntax)this.Visit((ISymbol)symbol.ContainingType ?? symbol.ContainingNamespace) : null;
           SimpleNameSyntax nameSyntax = SyntaxFactory.IdentifierName(symbol.Name);

           if (symbol.IsGenericType)
           {
               List<TypeSyntax> typeArgumentSyntaxs = new List<TypeSyntax>();
               foreach (var typeArg in symbol.TypeArguments)
               {
                   // Type arguments go through this same visitor, so their qualification matches
                   // the outer type's. In qualified mode, Dictionary<string, Foo> with Foo in the
                   // global namespace renders as
                   // System.Collections.Generic.Dictionary<System.String, global::Foo>.
                   typeArgumentSyntaxs.Add(this.Visit(typeArg));
               }

               nameSyntax = SyntaxFactory.GenericName(nameSyntax.Identifier, 
                   SyntaxFactory.TypeArgumentList(
                    SyntaxFactory.SeparatedList<TypeSyntax>(typeArgumentSyntaxs)));
           }

           // The container is null here only when the type sits in the global namespace. That case
           // gets a global:: alias instead of a namespace chain.
           if (this.UseQualifiedNames && containingSyntax == null)
           {
               return SyntaxFactory.AliasQualifiedName(
                   SyntaxFactory.IdentifierName(
                       SyntaxFactory.Token(SyntaxKind.GlobalKeyword)),
                   nameSyntax);
           }

           if (containingSyntax == null || !this.UseQualifiedNames)
               return nameSyntax;

           return SyntaxFactory.QualifiedName(containingSyntax, nameSyntax);
       }

       public override TypeSyntax VisitMethod(IMethodSymbol symbol)
       {
           var memberSymbol = symbol;

           var parentName = GetParentName(memberSymbol);
           var memberName = GetMemberName(symbol);

           if (parentName == null)
             return memberName;

           return SyntaxFactory.QualifiedName(parentName, memberName);
       }

       public override TypeSyntax VisitPointerType(IPointerTypeSymbol symbol)
       {
           return SyntaxFactory.PointerType(this.Visit(symbol.PointedAtType));
       }

       public override TypeSyntax VisitProperty(IPropertySymbol symbol)
       {
           var memberSymbol = symbol;

           var parentName = GetParentName(memberSymbol);
           var memberName = GetMemberName(symbol);

           if (parentName == null)
             return memberName;

           return SyntaxFactory.QualifiedName(parentName, memberName);
       }

       public override TypeSyntax VisitTypeParameter(ITypeParameterSymbol symbol)
       {
           // The base visitor's default result is null, so a type parameter falls back to its bare
           // name, such as T.
           var result = base.VisitTypeParameter(symbol);
           if (result == null)
           {
               result = SyntaxFactory.IdentifierName(symbol.Name);
           }
           return result;
       }

       #endregion // Visit methods

       NameSyntax GetParentName(ISymbol memberSymbol)
       {
           if(this.UseQualifiedNames)
           {
               // Only the containing type is visited, so a member of a global-namespace type
               // renders as global::Type.Member.
               return (NameSyntax)this.Visit(memberSymbol.ContainingType);
           }
           return null;
       }

       /// <summary>
       /// Subclasses can override this to change how the member's own segment is rendered; by
       /// default it is the symbol name as a plain identifier.
       /// </summary>
       protected virtual SimpleNameSyntax GetMemberName(ISymbol symbol)
       {
           return SyntaxFactory.IdentifierName(symbol.Name);
       }

   } // class SyntaxSymbolVisitor

}
