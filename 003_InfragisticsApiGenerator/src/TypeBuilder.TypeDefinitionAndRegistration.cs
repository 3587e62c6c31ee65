/*
 * Builds a generated type's definition from a Roslyn type symbol, and builds a registry of
 * external object factories across one generation pass. InitializeTypeDefinition visits the
 * symbol's own members and selected members of its base types. It can then add a Reset method and,
 * when internal classes live in a separate assembly, a static constructor, and it records concrete
 * classes and structs in _externalRegCtorTypes. OnBeforeCreateTypes creates that list before types
 * are built, and OnAfterCreateTypes reads it afterwards to emit an internal static registration
 * class. Virtual hooks at the end let derived builders turn these features on or off.
 */
extern alias UPD;
extern alias CS;

using System;
using System.Collections.Generic;
using System.Linq;
using CS::Infragistics.CodeDom;

namespace Infragistics.ApiGenerator
{
    using Microsoft.CodeAnalysis;
    using Microsoft.CodeAnalysis.CSharp;
    using Microsoft.CodeAnalysis.CSharp.Syntax;
    using File = System.IO.File;
    using Formatting = System.Xml.Formatting;

    internal partial class TypeBuilder : TypeBuilderBase
    {
        protected virtual void InitializeTypeDefinition(INamedTypeSymbol symbol, TypeDefinition definition)
        {
			this.Generator.WithDocumentCommentAndAttributes(symbol, definition, d => d.Declaration.GetLeadingTrivia(), (d, t) => { d.WithLeadingTrivia(t); return d;}, (d, a) => { d.AddAttributeLists(a); return d; });

			// One visitor collects every member, own or inherited, into the same definition.
			var visitor = new TypeSymbolVisitor(this, definition);

			var lowestTypeForMemberVisiting = this.GetLowestBaseTypeForMembers(symbol);

			var type = symbol;
			// Each pass of this loop handles one class in the chain: first the symbol itself, then
			// its bases, until it reaches the lowest type or runs out of bases.
			do {
				foreach (var member in type.GetMembers())
				{
					// skip base class members
					if (symbol != type)
					{
						// Inherited members are filtered by kind: fields, properties and events
						// pass, ordinary methods pass, and everything else, including nested
						// types, is skipped.
						switch (member.Kind)
						{
							case SymbolKind.Field:
							case SymbolKind.Property:
							case SymbolKind.Event:
								break;
							case SymbolKind.Method:
								// Constructors, accessors, operators and other special methods of
								// a base type are dropped, so property accessors arrive only
								// through their property.
								if (((IMethodSymbol) member).MethodKind != MethodKind.Ordinary)
									continue;
								break;
							default:
								continue;
						}

						// An explicit interface implementation on a base type is not re-exposed on
						// the derived type.
						if (GeneratorUtilities.IsExplicitInterfaceImplementation(member))
							continue;
					}

					visitor.Visit(member);
				}

				type = type.BaseType;
			}
				// only go as far as the lowest type necessary for visiting members
			while (type != null && type != lowestTypeForMemberVisiting);

			// The hook returns false by default, so only derived builders that override it get a
			// Reset method.
			if (this.ShouldIncludeResetMethods(symbol))
			{
				// Reset methods before we add Reset method
				var sortedResetMethods = new List<Tuple<string, ExpressionSyntax>>();
				foreach (var prop in definition.Properties)
				{
					foreach (var member in prop.Members)
					{
						var method = member as MethodDeclarationSyntax;
						if (method != null)
						{
							// Any method whose name starts with Reset, declared among a property's
							// members, is collected together with that property's compilation
							// constant, which may be null.
							if (method.Identifier.Text.StartsWith("Reset"))
							{
								sortedResetMethods.Add(Tuple.Create(method.Identifier.Text,
									prop.CompilationConstant));
							}
						}
					}
				}
				var resetStatements = new List<StatementSyntax>();
				if (sortedResetMethods.Count > 0)
				{
					// all the resetXXX calls must be sorted properly so that dependencies are preserved. 
					// see also MethodOrderVisitor for propertychange events.
					sortedResetMethods.Sort();
					ExpressionSyntax activeConditionalCompilationCheck = null;

					foreach (var i in sortedResetMethods)
					{
						// Consecutive calls that share a constant stay in one #if block. For
						// example, ResetA (no constant), ResetB (X), ResetC (X), ResetD (Y) gives:
						// no directive on ResetA, #if X on ResetB, nothing on ResetC, #endif plus
						// #if Y on ResetD, and a final #endif.
						var statement = GeneratorUtilities.CreateThisOrBaseMethodInvocation(i.Item1, true);

						if ( !GeneratorUtilities.AreEquivalent(activeConditionalCompilationCheck, i.Item2))
						{
							// The #endif closing the previous block must be added before the new
							// #if, because AddLeadingTrivia appends; the emitted order is
							// therefore "#endif" then "#if", which is what the C# preprocessor
							// needs.
							if (activeConditionalCompilationCheck != null)
							{
								statement =
									statement.AddLeadingTrivia(GeneratorUtilities.CreateEndIfDirective());
							}

							if (i.Item2 != null)
							{
								statement = statement.AddLeadingTrivia(GeneratorUtilities.CreateIfDirective(i.Item2));
							}

							activeConditionalCompilationCheck = i.Item2;
						}

						resetStatements.Add(statement);
					}

					// Closes the last open block, so that ResetInternal and the later statements
					// are never conditional.
					if (activeConditionalCompilationCheck != null)
					{
						resetStatements.AddEndIf();
					}
				}
				var baseInfo = this.Generator.GetBaseTypeInfo(symbol);
				var tokens = GeneratorUtilities.PublicTokenList;
				// ResetInternal is called after every generated reset and is also declared as a
				// partial method, so that hand-written code can hook into Reset.
				resetStatements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("ResetInternal", true));
				definition.Methods.Add(new MemberDeclarationItem("ResetInternal", GeneratorUtilities.CreatePartialMethod("ResetInternal", false), null));

				// With no generated base, Reset is public and virtual, or just public when the
				// type is sealed. With a generated base it overrides, and its last statement is a
				// Reset invocation built with false instead of true.
				if (baseInfo == null)
				{
					if (!symbol.IsSealed)
					{
						tokens = tokens.Add(SyntaxFactory.Token(SyntaxKind.VirtualKeyword));
					}
				}
				else
				{
					tokens = tokens.Add(SyntaxFactory.Token(SyntaxKind.OverrideKeyword));
					resetStatements.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation("Reset", false));
				}

				var resetMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, "Reset")
					.WithModifiers(tokens)
					.WithBody(SyntaxFactory.Block(resetStatements)).WithLeadingTrivia(SyntaxFactory.CarriageReturnLineFeed,
					SyntaxFactory.Trivia(DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Resets all the properties to their default values"))));

				definition.Methods.Add(new MemberDeclarationItem("Reset", resetMethod, null));
			}

			if (this.Generator.AreInternalClassesInSeparateAssembly)
			{
				switch (symbol.TypeKind)
				{
					case TypeKind.Struct:
					case TypeKind.Class:
						// Only concrete classes and structs are queued, because OnAfterCreateTypes
						// emits a factory entry for each queued type.
						if (this.ShouldCreateIWidgetInternalImplementation(symbol) && !symbol.IsAbstract)
						{
							this._externalRegCtorTypes.Add(symbol);
						}
						break;
				}

				var statements = new List<StatementSyntax>();
				this.GetStaticCtorStatements(symbol, statements);

				// The static constructor and its partial hook method are emitted only when
				// GetStaticCtorStatements produced at least one statement.
				if (statements.Count > 0)
				{
					var ctor = SyntaxFactory.ConstructorDeclaration(this.Generator.GetTypeInfo(symbol).Name)
						.WithModifiers(GeneratorUtilities.StaticTokenList)
						.WithBody(SyntaxFactory.Block(statements));

					definition.Constructors.Add(new MemberDeclarationItem("Static", ctor, null));

					definition.Methods.Add(new MemberDeclarationItem(StaticCtorPartialMethodName, GeneratorUtilities.CreatePartialMethod(StaticCtorPartialMethodName, true), null));
				}
			}

			this.AddCopyInternalBaseClassInfoMethods(symbol, definition);
		}

	    private bool IsCopyInternalBaseClassInfoMember(ISymbol member)
	    {
	        // A member qualifies only if it is a public instance field that is neither const nor
	        // readonly, or a public instance property that is not read-only.
	        if (!member.IsStatic && member.DeclaredAccessibility == Accessibility.Public)
	        {
	            switch (member.Kind)
	            {
	                case SymbolKind.Field:
	                    var field = (IFieldSymbol) member;
	                    if (!field.IsConst && !field.IsReadOnly)
	                        return true;
	                    break;
	                case SymbolKind.Property:
	                    if (!((IPropertySymbol) member).IsReadOnly)
	                        return true;
	                    break;
	            }
	        }

	        return false;
	    }

	   internal virtual bool IsXamarinFormsBuilder
        {
            get { return false; }
        }

        private bool NeedCopyInternalBaseClassInfoMethod(INamedTypeSymbol symbol)
        {
            // Applies only to types the generator knows that also have an event-args class. The
            // walk then looks for a base type the generator does not know that has at least one
            // qualifying member.
            if (symbol != null && this.Generator.GetTypeInfo(symbol)!=null && GeneratorUtilities.GetEventArgsClass(symbol, true) !=null )
            {
                var baseType = symbol.BaseType;
                do
                {
                    if (this.Generator.GetTypeInfo(baseType) == null)
                    {
                        foreach (var member in baseType.GetMembers())
                        {
                            if (this.IsCopyInternalBaseClassInfoMember(member))
                                return true;
                        }
                    }
			        baseType = baseType.BaseType;
                } while (baseType != null);
            }

            return false;
        }

        protected internal virtual bool NeedsSyncFlattenHelperMethods(IPropertySymbol property)
        {
            return false;
        }

        internal bool NeedsSyncFlattenHelperMethodsResolved(IPropertySymbol property)
        {
            // Both checks must pass. Because the hook returns false by default, this is false
            // unless a derived builder overrides it.
            if (!this.Generator.FlattenedPropertyHelper.IsFlattenedProperty(property))
                return false;

            if (!this.NeedsSyncFlattenHelperMethods(property))
                return false;

            return true;
        }

	    internal override void OnBeforeCreateTypes(CompilationBuilder builder)
	    {
	        // The list is recreated for each pass before any type is initialized, because
	        // InitializeTypeDefinition adds to it and OnAfterCreateTypes consumes it.
	        this._externalRegCtorTypes = new List<INamedTypeSymbol>();
	        base.OnBeforeCreateTypes(builder);
        }

	    internal override void OnAfterCreateTypes(CompilationBuilder builder)
	    {
	        base.OnAfterCreateTypes(builder);

			if (this.Generator.AreInternalClassesInSeparateAssembly)
			{
				// The registration class name is made unique for this assembly, so each generated
				// assembly gets its own class.
				var defaultStatements = PclTypeBuilder.GetExternalObjectRegistrationInitStatements(ExternalObjectRegistrationClassName, this);

				var externalObjectRegistrationInitClassName = AttributeUtilities.GetUniqueAssemblyClassName(this.Generator.Compilation.Assembly, this.ExternalObjectRegistrationClassName);

				var classDeclaration = SyntaxFactory.ClassDeclaration(externalObjectRegistrationInitClassName)
					.WithModifiers(GeneratorUtilities.InternalStaticTokenList);
				
				ExpressionSyntax activeConditionalCompilationCheck = null;
				// Generic types are skipped. The rest are ordered by full name so the emitted
				// registrations come out in a stable order.
				var sortedExternalCtorTypes = this._externalRegCtorTypes.Where(s => !s.IsGenericType).Select(s => new
				{
					FullName = this.Generator.GetTypeInfo(s).FullName,
					OldType = this.Generator.QualifiedRenameVisitor.Visit(s),
					NewType = (NameSyntax)SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(s),
					Symbol = s
				}).OrderBy(n => n.FullName);

				foreach (var t in sortedExternalCtorTypes)
				{
					// Each entry adds typeof(old type) and a factory expression to Table, or to
					// XFTable when the builder is a Xamarin.Forms builder.
					var statement = SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateInvocationExpression(GeneratorUtilities.CreateSimpleMemberAccess(GeneratorUtilities.CreateSimpleMemberAccess(PclTypeBuilder.GetExternalObjectFactoryExpression(this.Generator), this.IsXamarinFormsBuilder ? "XFTable" : "Table"), "Add"),
						SyntaxFactory.Argument(SyntaxFactory.TypeOfExpression(t.OldType)),
						SyntaxFactory.Argument(CreateExternalObjectFactoryExpression(t.OldType,t.NewType,t.Symbol))
						));

					var conditionalCompilationCheck = this.Generator.GetIfDefExpression(t.Symbol);

					// Unlike in the Reset code, the #endif is added as a separate item before this
					// statement, and then the new #if is attached to the statement. Only
					// neighbours in the sorted order share a block.
					if (!GeneratorUtilities.AreEquivalent(conditionalCompilationCheck, activeConditionalCompilationCheck))
					{
						if (activeConditionalCompilationCheck != null)
						{
							defaultStatements.AddEndIf();
						}

						if (conditionalCompilationCheck != null)
						{
							statement = statement.AddLeadingTrivia(GeneratorUtilities.CreateIfDirective(conditionalCompilationCheck));
						}

						activeConditionalCompilationCheck = conditionalCompilationCheck;
					}

					defaultStatements.Add(statement);
				}

				if (activeConditionalCompilationCheck != null)
				{
					defaultStatements.AddEndIf();
				}

				var constructor = SyntaxFactory.ConstructorDeclaration(externalObjectRegistrationInitClassName)
					.WithModifiers(GeneratorUtilities.StaticTokenList)
					.WithBody(SyntaxFactory.Block(defaultStatements));

				// The empty body is enough: calling this static method makes the runtime run the
				// class's static constructor first, and that constructor does the registration.
				var initMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, ExternalObjectRegistrationInitMethodName)
					.WithModifiers(GeneratorUtilities.InternalStaticTokenList)
					.WithBody(SyntaxFactory.Block());

				classDeclaration = classDeclaration.AddMembers(constructor, initMethod);

				// A null DefaultNamespace places the class in the global namespace.
				builder.AddType(this.DefaultNamespace ?? string.Empty, classDeclaration, GeneratedTypeKind.InternalPartialType);
			}
		}
		internal override void ProcessSuppressedType(CompilationBuilder builder, INamedTypeSymbol symbol)
		{
			base.ProcessSuppressedType(builder, symbol);

			// A suppressed type still gets an internal partial type when the generator and this
			// builder both allow it, and its base type exists, is not suppressed, and is known to
			// the generator.
			if (this.Generator.ShouldCreateIWidgetInternalImplementation 
				&& this.ShouldCreateIWidgetInternalImplementation(symbol) 
				&& symbol.BaseType != null 
				&& !this.Generator.SuppressedTypes.Contains(symbol.BaseType) 
				&& this.Generator.GetTypeInfo(symbol.BaseType, true) != null)
			{
				var internalTypeDeclaration = this.CreateInternalPartialType(symbol);

				if (internalTypeDeclaration != null)
				{
					// The declaration is wrapped in the symbol's #if condition and skipped when
					// CreateInternalPartialType returns null.
					builder.AddType(
						GeneratorUtilities.GetNamespace(symbol),
						this.Generator.WithIfDef(symbol, internalTypeDeclaration), GeneratedTypeKind.InternalPartialType);
				}
			}
		}

		/// <summary>
		/// These virtual hooks set the defaults of the base builder: internal implementations and
		/// external registration are on, and Reset, ShouldSerialize and weak event handlers are
		/// off.
		/// </summary>
		protected virtual bool ShouldCreateIWidgetInternalImplementation(INamedTypeSymbol symbol)
		{
			return true;
		}

		protected virtual bool ShouldIncludeResetMethods(INamedTypeSymbol symbol)
		{
			return false;
		}

		protected virtual bool ShouldIncludeShouldSerializeMethods(INamedTypeSymbol symbol)
		{
			return false;
		}

		protected virtual bool ShouldRegisterForExternalObjectCreation(INamedTypeSymbol symbol)
		{
			return true;
		}

		protected virtual bool ShouldUseWeakEventHandler(INamedTypeSymbol type)
		{
			return false;
		}
	}
}
