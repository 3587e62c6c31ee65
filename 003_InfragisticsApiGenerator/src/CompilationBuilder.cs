/*
 * Collects generated type and delegate declarations, each tagged with a namespace and a
 * GeneratedTypeKind, and turns them into compilation unit roots that are then simplified. The
 * abstract base sends its public AddType overloads into one protected AddType, and gives every
 * strategy a shared static Simplify step. IndividualFileCompilationBuilder keeps each type as its
 * own root keyed by a file name. It can also divert enums and internal partial types into nested
 * SingleRootCompilationBuilder instances, whose single roots become extra documents. The grouped
 * builders map each kind to a NamespaceTypes bucket, and their GetRoots builds one root per
 * distinct non-empty bucket, keyed by kind. Types must all be added before GetRoots is called,
 * since roots are built from the state held at that moment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Editing;
using Microsoft.CodeAnalysis.Formatting;
using Microsoft.CodeAnalysis.FindSymbols;
using Microsoft.CodeAnalysis.MSBuild;
using Microsoft.CodeAnalysis.Options;
using Microsoft.CodeAnalysis.Rename;
using Microsoft.CodeAnalysis.Simplification;
using Microsoft.CodeAnalysis.Text;

namespace Infragistics.ApiGenerator
{
	// Abstract base class to help support multiple generation strategies.
	internal abstract class CompilationBuilder
    {
        internal readonly Dictionary<string, object> Resources;
        /// <summary>
        /// Emitted as [assembly: ...] lists only on the main public root built by the grouped
        /// builders' GetRoots; IndividualFileCompilationBuilder does not read this list.
        /// </summary>
        internal readonly List<AttributeSyntax> MainAssemblyAttributes;

        internal CompilationBuilder()
        {
            Resources = new Dictionary<string, object>();
            MainAssemblyAttributes = new List<AttributeSyntax>();
        }

		/// <summary>
		/// The single place where a strategy stores a declaration; the public overloads limit
		/// callers to type and delegate declarations.
		/// </summary>
		protected abstract void AddType(string @namespace, MemberDeclarationSyntax type, GeneratedTypeKind generatedTypeKind);

        public void AddType(string @namespace, BaseTypeDeclarationSyntax type, GeneratedTypeKind generatedTypeKind) 
		{ this.AddType(@namespace, (MemberDeclarationSyntax)type, generatedTypeKind); }

        public void AddType(string @namespace, DelegateDeclarationSyntax delegateType, GeneratedTypeKind generatedTypeKind) 
		{ this.AddType(@namespace, (MemberDeclarationSyntax)delegateType, generatedTypeKind); }

        /// <summary>
        /// Rewrites rootTuples in place in two passes and keeps each entry's Item1 key. Entries are
        /// matched to temporary trees and documents by index, so the list must not be reordered or
        /// resized while this runs.
        /// </summary>
        internal static async Task Simplify<T>(ApiGenerator generator, List<Tuple<T, CompilationUnitSyntax>> rootTuples, Func<T, string> getFileName)
        {
                var tempTrees = rootTuples.Select(t => SyntaxFactory.SyntaxTree(t.Item2)).ToArray();
                // The rewriter gets a factory that yields the generator's compilation extended
                // with every temporary tree, so names in one generated root can bind to types
                // declared in another.
                var rewriter = new GlobalAliasRewriter(() => generator.Compilation.AddSyntaxTrees(tempTrees));

                for (int i = 0; i < tempTrees.Length; i++)
                {
                    var oldRoot = tempTrees[i].GetRoot();
                    var newRoot = rewriter.Visit(oldRoot);
                    // Only a root that the rewriter actually replaced is written back.
                    if (oldRoot != newRoot)
                    {
                        rootTuples[i] = Tuple.Create(rootTuples[i].Item1, (CompilationUnitSyntax)newRoot);
                    }
                }

                var workspace = new AdhocWorkspace();
                var proj = workspace.AddProject("Generated", "C#");
                // The project references the compilation's external assemblies so the simplifier
                // can bind types that are not generated here.
                proj = proj.AddMetadataReferences(generator.Compilation.ExternalReferences);

                var documents = rootTuples.Select(t => proj.AddDocument(getFileName(t.Item1), t.Item2)).ToArray();

                var options = workspace.Options;
                // Setting this option to true makes the reducer keep this. qualifications on
                // member access rather than stripping them.
                options = options.WithChangedOption(SimplificationOptions.QualifyMemberAccessWithThisOrMe, "C#", true);

                for (int i = 0; i < documents.Length; i++)
                {
                    // Only nodes carrying Simplifier.Annotation are reduced; CreateRoot puts that
                    // annotation on the whole grouped root.
                    var d = await Simplifier.ReduceAsync(documents[i], Simplifier.Annotation, options, generator.CancellationToken);

                    // An unchanged document keeps the root already stored in the tuple.
                    if (d != documents[i])
                    {
                        var root = await d.GetSyntaxRootAsync(generator.CancellationToken) as CompilationUnitSyntax;

                        rootTuples[i] = Tuple.Create(rootTuples[i].Item1, root);
                    }
                }
        }
    }

	// Generates individual files.
    internal class IndividualFileCompilationBuilder : CompilationBuilder
    {
        private readonly bool _combineEnums;
        private readonly bool _combineIWidgetInternal;
        /// <summary>
        /// Keeps declarations in the order they were added and accepts duplicates; clashing file
        /// names are resolved later in GetRoots.
        /// </summary>
        private readonly List<Tuple<string, MemberDeclarationSyntax, GeneratedTypeKind>> _types;

        public IndividualFileCompilationBuilder(bool combineEnums, bool combineIWidgetInternal)
        {
            _combineEnums = combineEnums;
            _combineIWidgetInternal = combineIWidgetInternal;
            _types = new List<Tuple<string, MemberDeclarationSyntax, GeneratedTypeKind>>();
        }

        protected override void AddType(string @namespace, MemberDeclarationSyntax type, GeneratedTypeKind generatedTypeKind)
        {
            _types.Add(new Tuple<string, MemberDeclarationSyntax, GeneratedTypeKind>(@namespace, type, generatedTypeKind));
        }

        /// <summary>
        /// Returns a map from file name, without extension, to root, after the roots have gone
        /// through Simplify.
        /// </summary>
        public async Task<Dictionary<string, CompilationUnitSyntax>> GetRoots(ApiGenerator generator)
        {
            var documents = new List<Tuple<string, CompilationUnitSyntax>>();

            // Each nested builder maps every kind to one bucket, so it yields at most one combined
            // root.
            var singleRootBuilder = _combineEnums == true ? new SingleRootCompilationBuilder() : null;
            var iWidgetInternalBuilder = _combineIWidgetInternal == true ? new SingleRootCompilationBuilder() : null;

            // to track file names already in use
            var fileNameTracking = new HashSet<string>();

            foreach (var tuple in this._types)
            {
				// Move enums into a combined builder if we're supposed to do that.
				if (singleRootBuilder != null)
				{
                    // Enums are checked before the kind, so an enum of any kind, even
                    // InternalPartialType, lands in the Enums root and is re-tagged
                    // MainPublicType.
                    var enumDecl = tuple.Item2 as EnumDeclarationSyntax;
                    if (enumDecl != null)
                    {
                        singleRootBuilder.AddType(tuple.Item1, enumDecl, GeneratedTypeKind.MainPublicType);
                        continue;
                    }
                }

                GeneratedTypeKind kind = tuple.Item3;
                if (kind == GeneratedTypeKind.InternalPartialType && iWidgetInternalBuilder != null)
                {
                    var member = tuple.Item2 as BaseTypeDeclarationSyntax;
                    if (member != null)
                        iWidgetInternalBuilder.AddType(tuple.Item1, member, tuple.Item3);
                    else
                    {
                        // A member that is neither a base type nor a delegate is logged, and the
                        // direct cast below then throws InvalidCastException, ending GetRoots.
                        if (tuple.Item2 is DelegateDeclarationSyntax == false)
                            generator.LogError("Unexpected type:" + tuple.Item2);

                        iWidgetInternalBuilder.AddType(tuple.Item1, (DelegateDeclarationSyntax)tuple.Item2, tuple.Item3);
                    }
                }
                else
                {
                    var typeName = GeneratorUtilities.GetIdentifier(tuple.Item2).ValueText;
                    var root = SyntaxFactory.CompilationUnit();
                    // A null or empty namespace puts the declaration at the top level of the
                    // compilation unit.
                    if (string.IsNullOrEmpty(tuple.Item1))
                    {
                        root = root.AddMembers(tuple.Item2);
                    }
                    else
                    {
                        root = root.AddMembers(SyntaxFactory.NamespaceDeclaration(SyntaxFactory.ParseName(tuple.Item1)).WithMembers(SyntaxFactory.SingletonList<MemberDeclarationSyntax>(tuple.Item2)));
                    }

                    // Partial types get a suffix so their file name doesn't conflict with the main type's file.
                    switch (tuple.Item3)
                    {
                        // Example: an internal partial of Foo is named Foo.internal, while its
                        // main type stays Foo.
                        case GeneratedTypeKind.InternalPartialType: typeName += ".internal"; break;
                        case GeneratedTypeKind.ExtendedPublicPartialType: typeName += ".public"; break;
                        case GeneratedTypeKind.MainPublicType: break;
                    }

                    // The name is tried first as is. With Foo already taken, the next Add reserves
                    // Foo1, so the loop then fails on Foo1 and settles on Foo2. The warning is
                    // logged only when Foo1 was already taken as well.
                    if (!fileNameTracking.Add(typeName))
                    {
                        // there is already a type with the same name so generate a numbered file name
                        if (!fileNameTracking.Add(typeName + 1))
                            generator.LogWarning(null, string.Format("There are multiple types with the name '{0}' which is used to determine the filename for the resulting document.", typeName));

                        int i = 1;
                        for (; !fileNameTracking.Add(typeName + i); i++)
                        { }
                        typeName = typeName + i;
                    }

                    documents.Add(Tuple.Create(typeName, root));
                }
            }

			if(singleRootBuilder != null)
            {
                // The check only logs, and the Enums entry is still added, so ToDictionary at the
                // end then throws on the duplicate key.
                if (documents.Find(ii => ii.Item1 == "Enums") != null)
                    generator.LogError("There is a class/type named 'Enums' that will conflict with the combined enum file");

                // This nested root has already been simplified once, and it goes through Simplify
                // again below with the other documents.
                var roots = await singleRootBuilder.GetRoots(generator);
                if (roots.Count > 0)
                    documents.Add(Tuple.Create("Enums", roots.First().Value));
            }

            if (iWidgetInternalBuilder != null)
            {
                if (documents.Find(ii => ii.Item1 == "IWidgetInternal") != null)
                    generator.LogError("There is a class/type named 'IWidgetInternal' that will conflict with the combined IWidgetInternal implementation file");

                // As with Enums, a clash is only logged and then surfaces as a duplicate key in
                // ToDictionary.
                var roots = await iWidgetInternalBuilder.GetRoots(generator);
                if (roots.Count > 0)
                    documents.Add(Tuple.Create("IWidgetInternal", roots.First().Value));
            }

			// No documents means Simplify has nothing to process, so it is skipped.
			if(documents.Count > 0)
                await Simplify(generator, documents, s => s);

            // Every file name must be unique here; the numbering above ensures this for ordinary
            // types but not for the Enums and IWidgetInternal names.
            return documents.ToDictionary(t => t.Item1, t => t.Item2);
        }
    }

	// Base class for the strategies that group types into shared roots.
    internal abstract class GroupedRootCompilationBuilderBase : CompilationBuilder
    {
        /// <summary>
        /// Returning the same NamespaceTypes instance for several kinds merges those kinds into one
        /// root, and GetRoots relies on reference equality to notice this.
        /// </summary>
        internal abstract NamespaceTypes GetNamespaceTypes(GeneratedTypeKind kind);

		protected override void AddType(string @namespace, MemberDeclarationSyntax type, GeneratedTypeKind generatedTypeKind)
        {
            this.GetNamespaceTypes(generatedTypeKind).Add(@namespace, type);
        }

        /// <summary>
        /// Assembly attributes are sorted by the text of their name and each one gets its own list.
        /// For example, B and A come out as [assembly: A] then [assembly: B].
        /// </summary>
        internal static CompilationUnitSyntax CreateRoot(NamespaceTypes namespaceTypes, List<AttributeSyntax> assemblyAttributes = null )
        {
            var list = namespaceTypes.CreateNodes();
            SyntaxList<AttributeListSyntax> attrsList = SyntaxFactory.List<AttributeListSyntax>();
            if (assemblyAttributes != null && assemblyAttributes.Count > 0)
            {
                // The specifier for a global attribute - [assembly: ...]
                var assemblyAttributeTarget = SyntaxFactory.AttributeTargetSpecifier(SyntaxFactory.Token(SyntaxKind.AssemblyKeyword));
                attrsList = SyntaxFactory.List<AttributeListSyntax>(assemblyAttributes.OrderBy(a => a.Name.ToString()).Select(a => SyntaxFactory.AttributeList(SyntaxFactory.SingletonSeparatedList<AttributeSyntax>(a)).WithTarget(assemblyAttributeTarget)));
            }
			
            // The simplifier annotation on the whole unit lets Simplifier.ReduceAsync work on
            // every node of the grouped root.
            return SyntaxFactory.CompilationUnit().WithAttributeLists(attrsList).WithMembers(SyntaxFactory.List<SyntaxNode>(list)).WithAdditionalAnnotations(Simplifier.Annotation);
        }

        /// <summary>
        /// Builds at most three roots, skipping empty buckets and any bucket already covered by
        /// another kind.
        /// </summary>
        public async Task<Dictionary<GeneratedTypeKind, CompilationUnitSyntax>> GetRoots(ApiGenerator generator)
        {
            var mainTypes = GetNamespaceTypes(GeneratedTypeKind.MainPublicType); // this is always the primary "default"
            var internalWidgetInterfaces = GetNamespaceTypes(GeneratedTypeKind.InternalPartialType);
            var externalWidgetInterfaces = GetNamespaceTypes(GeneratedTypeKind.ExtendedPublicPartialType);

            var rootTuples = new List<Tuple<GeneratedTypeKind, CompilationUnitSyntax>>();

            // An empty main bucket yields no main root, and the assembly attributes are then not
            // emitted at all.
            if (mainTypes.NamespaceCount > 0)
                rootTuples.Add(Tuple.Create(GeneratedTypeKind.MainPublicType, CreateRoot(mainTypes, this.MainAssemblyAttributes)));

            // The internal root is built only when its bucket is a separate instance from the main
            // one and holds at least one namespace.
            if(mainTypes != internalWidgetInterfaces)
            if (internalWidgetInterfaces.NamespaceCount > 0)
                rootTuples.Add(Tuple.Create(GeneratedTypeKind.InternalPartialType, CreateRoot(internalWidgetInterfaces)));

            // The external root is skipped when it shares a bucket with either other kind. In
            // SingleRootPlusWidgetsCompilationBuilder it shares with the internal kind, so both
            // end up in the one root keyed InternalPartialType.
            if(mainTypes != externalWidgetInterfaces)
            if (externalWidgetInterfaces != internalWidgetInterfaces && externalWidgetInterfaces.NamespaceCount > 0)
                rootTuples.Add(Tuple.Create(GeneratedTypeKind.ExtendedPublicPartialType, CreateRoot(externalWidgetInterfaces)));

            await Simplify(generator, rootTuples, GetTempFileName);

            return rootTuples.ToDictionary(t => t.Item1, t => t.Item2);
        }


        /// <summary>
        /// These names only label documents in the temporary workspace; an unknown kind includes
        /// its numeric value, so kind 5 gives unrecognized5.g.cs.
        /// </summary>
        private static string GetTempFileName(GeneratedTypeKind kind)
        {
            switch (kind)
            {
                case GeneratedTypeKind.MainPublicType: return "mainTypes.g.cs";
                case GeneratedTypeKind.InternalPartialType: return "internalPartialTypes.g.cs";
                case GeneratedTypeKind.ExtendedPublicPartialType: return "externalWidgetPartialTypes.cs";
                default: return "unrecognized" + (int)kind + ".g.cs";
            }
        }
    }

	/// <summary>
	/// Every kind maps to one bucket, so GetRoots returns at most a single MainPublicType entry
	/// holding all added types.
	/// </summary>
	internal class SingleRootCompilationBuilder : GroupedRootCompilationBuilderBase
    {
        private NamespaceTypes _types;

        public SingleRootCompilationBuilder()
        {
            _types = new NamespaceTypes();
        }

        internal override NamespaceTypes GetNamespaceTypes(GeneratedTypeKind kind) { return _types; }
    }

	/// <summary>
	/// Main and unknown kinds share one bucket, while both partial kinds share a second, giving at
	/// most a main root and one widget root.
	/// </summary>
	internal class SingleRootPlusWidgetsCompilationBuilder : GroupedRootCompilationBuilderBase
    {
        private NamespaceTypes _types;
        private NamespaceTypes _widgetTypes;

        public SingleRootPlusWidgetsCompilationBuilder()
        {
            _types = new NamespaceTypes();
            _widgetTypes = new NamespaceTypes();
        }

        internal override NamespaceTypes GetNamespaceTypes(GeneratedTypeKind kind)
        {
            switch (kind)
            {
                case GeneratedTypeKind.MainPublicType: return _types;

                case GeneratedTypeKind.InternalPartialType:
                case GeneratedTypeKind.ExtendedPublicPartialType:
                    return _widgetTypes;

                default: return _types;
            }
        }
    }

    /// <summary>
    /// Each known kind gets its own bucket, and unknown kinds fall into the main one, so GetRoots
    /// can return up to three roots.
    /// </summary>
    internal class GroupedRootCompilationBuilder : GroupedRootCompilationBuilderBase
    {
        private readonly NamespaceTypes _mainTypes;
        private readonly NamespaceTypes _internalPartialTypes;
        private readonly NamespaceTypes _externalWidgetInterfaces;

        public GroupedRootCompilationBuilder()
        {
            _mainTypes = new NamespaceTypes();
            _internalPartialTypes = new NamespaceTypes();
            _externalWidgetInterfaces = new NamespaceTypes();
        }

        internal override NamespaceTypes GetNamespaceTypes(GeneratedTypeKind kind)
        {
            switch (kind)
            {
                case GeneratedTypeKind.MainPublicType: return _mainTypes;
                case GeneratedTypeKind.InternalPartialType: return _internalPartialTypes;
                case GeneratedTypeKind.ExtendedPublicPartialType: return _externalWidgetInterfaces;
                default: return _mainTypes;
            }
        }
    }
}
