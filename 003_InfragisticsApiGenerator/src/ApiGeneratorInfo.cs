using System;
using System.Threading;
using Infragistics.Translator;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Contains arguments for initializing <see cref="ApiGenerator"/> instance.
	/// </summary>
	public class ApiGeneratorInfo
	{
		/// <summary>
		/// Contains the <see cref="Compilation"/> containing the C# code, including the compilation references.
		/// </summary>
		public readonly Compilation Compilation;

		/// <summary>
		/// Contains options passed to the <see cref="ApiGenerator"/> instance.
		/// </summary>
		public readonly ApiGeneratorOptions Options;

		/// <summary>
		/// Provides the cancellation token for the generation process.
		/// </summary>
		public readonly CancellationToken CancellationToken;

		/// <summary>
		/// The logger that will handle logging during the generation process.
		/// </summary>
		public readonly ILoggerEx Logger;

		/// <summary>
		/// Namespace of the attributes contained in a dll like Infragistics.PublicApi.Localization.
		/// </summary>
		public readonly string LocalizedAttributeNamespace;

		/// <summary>
		/// Creates an instance of this object.
		/// </summary>
		/// <param name="compilation">The <see cref="Compilation"/> containing the C# code, including the compilation references.</param>
		/// <param name="options">The <see cref="ApiGeneratorOptions"/>.</param>
		/// <param name="logger">The <see cref="ILoggerEx"/> that will handle logging during the generation process.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> for the generation process.</param>
		/// <param name="localizedAttributeNamespace">The namespace containing <see cref="LocalizedAttributeNamespace"/> such as Infragistics.Localization.</param>
		public ApiGeneratorInfo(
			Compilation compilation,
			ApiGeneratorOptions options,
			ILoggerEx logger = null,
			CancellationToken cancellationToken = default(CancellationToken),
			string localizedAttributeNamespace = null)
		{
			// Only the compilation is required; every other argument may be omitted.
			if (compilation == null)
				throw new ArgumentNullException(nameof(compilation));

			Compilation = compilation;
			// Options are stored as given and may be null.
			Options = options;
			CancellationToken = cancellationToken;
			// With no logger supplied, output goes to the shared DebugLogger instance, so Logger
			// is never null.
			Logger = logger ?? DebugLogger.Instance;
			// Null is kept as is when no localized attribute namespace is given.
			LocalizedAttributeNamespace = localizedAttributeNamespace;
		}
	}
}
