using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Improves performance by caching <see cref="SemanticModel"/> objects per <see cref="SyntaxTree"/>. 
	/// </summary>
	/// <remarks>
	/// <para class="note">
	/// <b>Note:</b> It has been observed that using <see cref="Compilation.GetSemanticModel"/> multiple
	/// times for the same syntax tree without persisting the <see cref="SemanticModel"/> instance is very
	/// slow.
	/// </para>
	/// </remarks>
	internal class SemanticModelCache
	{
		internal readonly Compilation Compilation;
		private readonly Dictionary<SyntaxTree, SemanticModel> _semanticModels;
		private readonly Dictionary<SyntaxTree, Compilation> _externalTreeCompilations;

		internal SemanticModelCache(Compilation rootCompilation)
		{
			Compilation = rootCompilation;
			_semanticModels = new Dictionary<SyntaxTree, SemanticModel>();
			_externalTreeCompilations = new Dictionary<SyntaxTree, Compilation>();

			// Syntax trees owned by referenced compilations must be bound by that compilation, not
			// the root one, or symbols would resolve against the wrong assembly.
			foreach (var externalReference in rootCompilation.References.OfType<CompilationReference>())
			{
				foreach (var tree in externalReference.Compilation.SyntaxTrees)
				{
					// If the same tree appears in several referenced compilations, the last one
					// enumerated wins.
					_externalTreeCompilations[tree] = externalReference.Compilation;
				}
			}
		}

		internal SemanticModel GetSemanticModel(SyntaxTree syntaxTree)
		{
			if (!_semanticModels.TryGetValue(syntaxTree, out var semanticModel))
			{
				// Trees not found in any referenced compilation, including the root's own, fall
				// back to the root compilation.
				if (!_externalTreeCompilations.TryGetValue(syntaxTree, out var compilation))
					compilation = Compilation;

				// Each tree gets exactly one model, created on first request and reused
				// afterwards.
				_semanticModels[syntaxTree] = semanticModel = compilation.GetSemanticModel(syntaxTree, ignoreAccessibility: false);
			}

			return semanticModel;
		}
	}
}
