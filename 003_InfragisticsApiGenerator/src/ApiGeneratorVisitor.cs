/*
 * Walks C# syntax trees to fill the generator's tables before output. Each top-level type,
 * delegate and enum has its symbol looked up through the generator's semantic model and
 * registered. Members of types that are not suppressed are visited to record split property info
 * and attribute-driven renames in RenamedMembers. CSharpSyntaxVisitor does not descend on its own,
 * so every container override loops over its members and calls Visit explicitly. All state lives
 * in the shared ApiGenerator, which the visitor only reads and fills.
 */
using System;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    internal class ApiGeneratorVisitor : CSharpSyntaxVisitor
    {
        private readonly ApiGenerator _generator;

        public ApiGeneratorVisitor(ApiGenerator generator)
        {
             _generator = generator;
        }

        public override void Visit(SyntaxNode node)
        {
            base.Visit(node);
        }

        public override void VisitCompilationUnit(CompilationUnitSyntax node)
        {
            // Only direct members are visited here. Namespaces and types descend through their own
            // overrides, and any node without an override falls to the base DefaultVisit, which
            // does nothing.
            foreach (MemberDeclarationSyntax member in node.Members)
                Visit(member);
        }

        public override void VisitClassDeclaration(ClassDeclarationSyntax node)
        {
            VisitTypeDeclaration(node);
        }

        public override void VisitDelegateDeclaration(DelegateDeclarationSyntax node)
        {
            // Delegates get no nesting check, unlike classes, structs and interfaces, so a
            // delegate declared inside a visited type is registered too. Delegates have no members
            // to visit.
            INamedTypeSymbol typeSymbol = _generator.GetSemanticModel(node.SyntaxTree).GetDeclaredSymbol(node);
            GeneratorTypeInfo info = _generator.TypeInfoFromSymbol(typeSymbol, true);
            if (info != null)
                _generator.RegisterTypeInfo(typeSymbol, info);
        }

        public override void VisitEnumDeclaration(EnumDeclarationSyntax node)
        {
            INamedTypeSymbol typeSymbol = _generator.GetSemanticModel(node.SyntaxTree).GetDeclaredSymbol(node);

            GeneratorTypeInfo info = _generator.TypeInfoFromSymbol(typeSymbol, true);
            // A null info leaves the enum unregistered and its members unvisited.
            if (info != null)
            {
                _generator.RegisterTypeInfo(typeSymbol, info);

                // Don't bother visiting members of suppressed types
                //
                if (!info.IsSuppressed)
                {
                    foreach (EnumMemberDeclarationSyntax ed in node.Members)
                        Visit(ed);
                }
            }
        }

        public override void VisitEnumMemberDeclaration(EnumMemberDeclarationSyntax node)
        {
            // Enum members take the same symbol path as methods and properties, so each can be
            // renamed by attribute.
            VisitTypeMember(node);
        }

        public override void VisitEventFieldDeclaration(EventFieldDeclarationSyntax node)
        {
            VisitFieldDeclarationHelper(node);
        }

        public override void VisitFieldDeclaration(FieldDeclarationSyntax node)
        {
            VisitFieldDeclarationHelper(node);
        }

        public override void VisitInterfaceDeclaration(InterfaceDeclarationSyntax node)
        {
            VisitTypeDeclaration(node);
        }

        public override void VisitNamespaceDeclaration(NamespaceDeclarationSyntax node)
        {
            foreach (MemberDeclarationSyntax member in node.Members)
                Visit(member);
        }

        public override void VisitMethodDeclaration(MethodDeclarationSyntax node)
        {
            VisitTypeMember(node);
        }

        public override void VisitPropertyDeclaration(PropertyDeclarationSyntax node)
        {
            VisitTypeMember(node);
        }

        public override void VisitStructDeclaration(StructDeclarationSyntax node)
        {
            VisitTypeDeclaration(node);
        }

        private void VisitFieldDeclarationHelper(BaseFieldDeclarationSyntax node)
        {
            if (node.Declaration != null)
            {
                // One declaration such as int a, b; holds two declarators. The symbol is taken per
                // declarator, so each field or event gets its own rename entry.
                foreach (VariableDeclaratorSyntax v in node.Declaration.Variables)
                {
                    ISymbol symbol = _generator.GetSemanticModel(node.SyntaxTree).GetDeclaredSymbol(v);
                    VisitTypeMemberSymbol(symbol);
                }
            }
        }

        private void VisitTypeMember(MemberDeclarationSyntax node)
        {
            ISymbol symbol = _generator.GetSemanticModel(node.SyntaxTree).GetDeclaredSymbol(node);
            VisitTypeMemberSymbol(symbol);
        }

        private void VisitTypeMemberSymbol(ISymbol symbol)
        {
            // A null symbol is ignored. Overrides are skipped, so split info and renames come only
            // from members that are not overrides.
            if (symbol != null && !symbol.IsOverride)
            {
                if (symbol.Kind == SymbolKind.Property)
                {
                    IPropertySymbol propertySymbol = (IPropertySymbol)symbol;
                    // The return value is not used here.
                    _generator.GetSplitPropertyInfo(propertySymbol, true);
                }

                string name = _generator.GetMemberNameFromAttribute(symbol);
                // A null or empty name leaves RenamedMembers untouched. Otherwise the entry is set
                // through the indexer, so visiting the same symbol again overwrites it instead of
                // throwing.
                if (!String.IsNullOrEmpty(name))
                    _generator.RenamedMembers[symbol] = SyntaxFactory.IdentifierName(name);
            }
        }

        private void VisitTypeDeclaration(TypeDeclarationSyntax node)
        {
            // Don't process nested types here or it will be done twice
            //
            if (node.Parent != null &&
                node.Parent.Kind() != SyntaxKind.CompilationUnit &&
                node.Parent.Kind() != SyntaxKind.NamespaceDeclaration)
            {
                return;
            }

            INamedTypeSymbol typeSymbol = _generator.GetSemanticModel(node.SyntaxTree).GetDeclaredSymbol(node);

            // Check to see if we've seen this type so we're not adding the same type info more than once
            //
            GeneratorTypeInfo typeInfo;
            // TryGetValue can report a hit whose stored value is null. That case falls through to
            // TypeInfoFromSymbol, but since wasFound is true the new info is not registered.
            bool wasFound = _generator.GeneratorTypes.TryGetValue(typeSymbol, out typeInfo);

            if (typeInfo == null)
                typeInfo = _generator.TypeInfoFromSymbol(typeSymbol, true);

            // With no info the type's members are never visited. A suppressed type is still
            // registered, but its members are skipped.
            if (typeInfo != null)
            {
                if (wasFound == false)
                    _generator.RegisterTypeInfo(typeSymbol, typeInfo);

                // Don't bother visiting members of suppressed types
                //
                if (!typeInfo.IsSuppressed)
                    foreach (MemberDeclarationSyntax member in node.Members)
                        Visit(member);
            }
        }
    }
}
