using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Base class for results returned by the generator.
	/// </summary>
	public class GeneratorResultsBase
	{
		/// <summary>
		/// The dictionary is shared by reference with the builder that filled it, not copied.
		/// </summary>
		private readonly Dictionary<string, object> _resources;
		internal GeneratorResultsBase(Dictionary<string, object> resources)
		{
			_resources = resources;
		}

		/// <summary>
		/// A set of string resources that can come from the source members.
		/// </summary>
		public Dictionary<string, object> Resources { get { return _resources; } }
	}
	/// <summary>
	/// Contains information about any results returned by an operation that generates individual compilation units for the root namespaces of Ig.
	/// </summary>
	public class SeparatedTypesGeneratorResults : GeneratorResultsBase
	{
		/// <summary>
		/// Keys are relative folder paths and values are the compilation unit roots written for
		/// them.
		/// </summary>
		private readonly Dictionary<string, SyntaxNode> _compilationUnits;

		internal SeparatedTypesGeneratorResults(
			Dictionary<string, SyntaxNode> compilationUnits,
			Dictionary<string, object> resources) : base(resources)
		{
			_compilationUnits = compilationUnits;
		}

		/// <summary>
		/// Gets the files keyed by a path like "Target/Infragistics.Win.Editors" or "Default".
		/// </summary>
		public IDictionary<string, SyntaxNode> Files { get { return _compilationUnits; } }
	}

	/// <summary>
	/// Contains information about any results returned by an operation that generates a single or sets of compilation units for the root namespaces of Ig.
	/// </summary>
	public class GroupedTypesGeneratorResults : GeneratorResultsBase
	{
		/// <summary>
		/// Any of these roots may be null when no types of that kind were generated.
		/// </summary>
		private readonly SyntaxNode _mainRoot;
		private readonly SyntaxNode _internalRoot;
		private readonly SyntaxNode _extendedPublicRoot;

		internal GroupedTypesGeneratorResults(
			SyntaxNode mainRoot,
			SyntaxNode internalRoot,
			SyntaxNode extendedPublicRoot,
			Dictionary<string, object> resources) : base(resources)
		{
			_mainRoot = mainRoot;
			_internalRoot = internalRoot;
			_extendedPublicRoot = extendedPublicRoot;
		}

		/// <summary>
		/// Returns public main root.
		/// </summary>
		public SyntaxNode MainRoot { get { return _mainRoot; } }

		/// <summary>
		/// Returns internal partial root.
		/// </summary>
		public SyntaxNode InternalTypesRoot { get { return _internalRoot; } }

		/// <summary>
		/// Returns public extended partial root.
		/// </summary>
		public SyntaxNode ExtendedPublicTypesRoot { get { return _extendedPublicRoot; } }
	}
}
