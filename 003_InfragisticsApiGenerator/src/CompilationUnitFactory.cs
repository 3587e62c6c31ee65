using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Contains factory methods for creating <see cref="CompilationUnitSyntax" />.
	/// </summary>
	public static class CompilationUnitFactory
	{
		/// <summary>
		/// Generates root namespaces in a single file.
		/// </summary>
		/// <param name="generator">The generator to use to create the root namespaces.</param>
		/// <returns></returns>
		public static GroupedTypesGeneratorResults CreateGroupedCompilationUnit(ApiGenerator generator)
		{
			return CreateGroupedCompilationUnit(generator.CreateTypeBuilder());
		}

		internal static GroupedTypesGeneratorResults CreateGroupedCompilationUnit(TypeBuilderBase typeBuilder)
		{
			var builder = new GroupedRootCompilationBuilder();
			CreateTypes(builder, typeBuilder);
			// GetRoots is blocked on synchronously through Result, so any failure surfaces as an
			// AggregateException.
			var roots = builder.GetRoots(typeBuilder.Generator).Result;

			// A kind that produced no types leaves its root null rather than failing, so callers
			// must check each root.
			roots.TryGetValue(GeneratedTypeKind.MainPublicType, out var mainRoot);
			roots.TryGetValue(GeneratedTypeKind.InternalPartialType, out var internalRoot);
			roots.TryGetValue(GeneratedTypeKind.ExtendedPublicPartialType, out var extendedPublicRoot);

			return new GroupedTypesGeneratorResults(
				mainRoot,
				internalRoot,
				extendedPublicRoot,
				builder.Resources);
		}

		/// <summary>
		/// Generates separate <see cref="SyntaxNode"/> for each type in a dictionary where the key is the relative path of the parent fold and the value is <see cref="SyntaxNode"/>.
		/// </summary>
		/// <param name="generator">The generator to use to create the separate syntax nodes.</param>
		/// <param name="combineEnums">	Provide a value in spcifing whether the enums will be generated inside one file or seperately.</param>
		/// <param name="combineIWidgetInternal">	Provide a value in spcifing whether the IWidget interface(s) will be generated inside one file or seperately.</param>
		/// <returns></returns>
		public static SeparatedTypesGeneratorResults CreateSeparateCompilationUnits(
			ApiGenerator generator,
			bool combineEnums = false,
			bool combineIWidgetInternal = false)
		{
			return CreateSeparateCompilationUnits(generator.CreateTypeBuilder(), combineEnums, combineIWidgetInternal);
		}

		internal static SeparatedTypesGeneratorResults CreateSeparateCompilationUnits(
			TypeBuilderBase typeBuilder,
			bool combineEnums = false,
			bool combineIWidgetInternal = false)
		{
			var builder = new IndividualFileCompilationBuilder(combineEnums, combineIWidgetInternal);
			CreateTypes(builder, typeBuilder);

			var roots = builder.GetRoots(typeBuilder.Generator).Result;
			// The roots are copied into a new dictionary typed as SyntaxNode, so the builder's own
			// map is not exposed.
			return new SeparatedTypesGeneratorResults(roots.ToDictionary(p => p.Key, p => (SyntaxNode)p.Value), builder.Resources);
		}

		/// <summary>
		/// Generates root namespace that contains all types.
		/// </summary>
		/// <param name="generator">The generator to use to create the single file</param>
		/// <param name="separateWidgetTypes">When true the only <see cref="TypeCategory.Presentation" /> are placed a separate namespace.</param>
		/// <returns></returns>
		public static GroupedTypesGeneratorResults CreateSingleFileCompilationUnit(ApiGenerator generator, bool separateWidgetTypes)
		{
			return CreateSingleFileCompilationUnit(generator.CreateTypeBuilder(), separateWidgetTypes);
		}


		internal static GroupedTypesGeneratorResults CreateSingleFileCompilationUnit(TypeBuilderBase typeBuilder, bool separateWidgetTypes)
		{
			GroupedRootCompilationBuilderBase builder;
			// Choosing the builder is the only difference between the single-file and the
			// widget-separated layout.
			if (!separateWidgetTypes)
			{
				builder = new SingleRootCompilationBuilder();
			}
			else
			{
				builder = new SingleRootPlusWidgetsCompilationBuilder();
			}
			CreateTypes(builder, typeBuilder);

			var roots = builder.GetRoots(typeBuilder.Generator).Result;
			roots.TryGetValue(GeneratedTypeKind.MainPublicType, out var root);
			roots.TryGetValue(GeneratedTypeKind.InternalPartialType, out var internalRoot);
			roots.TryGetValue(GeneratedTypeKind.ExtendedPublicPartialType, out var extendedPublicRoot);

			return new GroupedTypesGeneratorResults(
				root,
				internalRoot,
				extendedPublicRoot,
				builder.Resources);
		}

		/// <summary>
		/// Order matters: the before hook, generated types, suppressed types, the after hook, then
		/// resources. Hooks may add types or resources that later steps depend on.
		/// </summary>
		private static void CreateTypes(CompilationBuilder builder, TypeBuilderBase typeBuilder)
		{
			typeBuilder.OnBeforeCreateTypes(builder);

			// The type map is snapshotted with ToArray so that creating types may add entries to
			// it without invalidating the enumeration.
			foreach (var generatorType in typeBuilder.Generator.GeneratorTypes.ToArray())
			{
				// Entries with no info or with AutoGenerate off are skipped entirely.
				if (generatorType.Value !=null && generatorType.Value.AutoGenerate)
				{
					var compilationFolderSubPath = generatorType.Value.Namespace;
					var type = generatorType.Key;

					try
					{
						typeBuilder.CreateTypes(builder, type, compilationFolderSubPath);
					}
					catch (System.Exception ex)
					{
						// The failing type is logged before rethrowing so the offending source
						// symbol is identified; the rethrow keeps the original stack and aborts
						// the whole run.
						typeBuilder.Generator.LogError(type, "An exception occurred while processing this type. Exception:" + ex.Message);
						throw;
					}
				}
			}

			foreach (var suppressedType in typeBuilder.Generator.SuppressedTypes)
			{
				try
				{
					typeBuilder.ProcessSuppressedType(builder, suppressedType);
				}
				catch (System.Exception ex)
				{
					typeBuilder.Generator.LogError(suppressedType, "An exception occurred while processing this suppressed type. Exception:" + ex.Message);
					throw;
				}
			}

			typeBuilder.OnAfterCreateTypes(builder);

			// Type builder resources overwrite any builder resource with the same key.
			foreach (var pair in typeBuilder.Resources)
			{
				builder.Resources[pair.Key] = pair.Value;
			}
		}
	}
}
