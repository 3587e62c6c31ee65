/*
 * Generates API code files for several platforms from one C# project. ExecuteImpl opens the
 * project with MSBuildWorkspace, using the build properties from GetPropertyMap, and gets its
 * compilation. It then calls AddNativeInfo for iOS, Android, UWP and the portable target; each
 * call writes that platform's native file when one is configured and records its generator. If a
 * Xamarin Forms target is set, ExecuteImpl writes that file, builds one renderer file per recorded
 * platform from the Forms generator and that platform's generator, and logs the members that any
 * generator suppresses. ExecuteOverride blocks until this async work finishes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Infragistics.Translator;
using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.MSBuild;
using ApiGeneratorTask;
using CompilerCore;

namespace Infragistics.ApiGenerator
{
	public class XamarinApiGeneratorOperation : ApiGeneratorOperationBase<XamarinGeneratorParameters>
	{
		/// <summary>
		/// Holds what the renderer stage needs for one platform: the platform, its native generator
		/// (reused as renderer input), the output paths and the factory that builds the renderer.
		/// </summary>
		internal class XamarinNativeInfo
		{
			internal readonly TargetPlatform Platform;
			internal readonly ApiGenerator NativeGenerator;
			internal readonly string NativeOutputFile;
			internal readonly string XamarinFormsOutputFile;
			internal readonly Func<XamarinFormsApiGenerator, ApiGenerator, XamarinRendererTypeBuilder> XfRendererGeneratorFactory;

			internal XamarinNativeInfo(
				TargetPlatform platform,
				ApiGenerator nativeGenerator,
				string nativeOutputFile,
				string xamarinFormsOutputFile,
				Func<XamarinFormsApiGenerator, ApiGenerator, XamarinRendererTypeBuilder> xfRendererGeneratorFactory)
			{
				this.Platform = platform;
				this.NativeGenerator = nativeGenerator;
				this.NativeOutputFile = nativeOutputFile;
				this.XamarinFormsOutputFile = xamarinFormsOutputFile;
				this.XfRendererGeneratorFactory = xfRendererGeneratorFactory;
			}
		}

		public XamarinApiGeneratorOperation()
		{
		}

		/// <summary>
		/// Returns false and records nothing when neither path is set or when native generation
		/// returns null. Otherwise it adds one entry and returns true. ExecuteImpl ignores the
		/// result, and only the entries added matter.
		/// </summary>
		private async Task<bool> AddNativeInfo(
			List<XamarinNativeInfo> nativeInfos,
			XamarinGeneratorParameters parameters, 
			TargetPlatform nativePlatform,
			ApiGeneratorInfo generatorInfo,
			TaskLoggingHelper log,
			List<string> outputFiles,
			string projectDir,
			Func<XamarinFormsApiGenerator, ApiGenerator, XamarinRendererTypeBuilder> xfRendererGeneratorFactory)
		{
			string nativeTargetFile = null;
			string xfNativeTargetFile = null;

			// A platform not listed here leaves both paths null, so the method returns false
			// below.
			switch (nativePlatform)
			{
				case TargetPlatform.Android:
					{
						nativeTargetFile = parameters.XamarinAndroidTargetFile;
						xfNativeTargetFile = parameters.XamarinFormsAndroidTargetFile;
						break;
					}

				case TargetPlatform.iOS:
					{
						nativeTargetFile = parameters.XamarinIOSTargetFile;
						xfNativeTargetFile = parameters.XamarinFormsIOSTargetFile;
						break;
					}

				case TargetPlatform.UWP:
					{
						nativeTargetFile = parameters.UWPTargetFile;
						xfNativeTargetFile = parameters.XamarinFormsUWPTargetFile;
						break;
					}

				case TargetPlatform.XfPcl:
					{
						nativeTargetFile = parameters.PortableTargetFile;
						xfNativeTargetFile = parameters.XamarinFormsPlatformTargetFile;
						break;
					}
			}

			// Example: Android with only XamarinFormsAndroidTargetFile set passes this check,
			// writes no native file, yet is still recorded so that its renderer can be generated.
			if (string.IsNullOrEmpty(nativeTargetFile) && string.IsNullOrEmpty(xfNativeTargetFile))
				return false;
			
			ApiGenerator nativeGenerator = ApiGeneratorFactory.CreateGenerator(
				nativePlatform, generatorInfo);

			XamarinNativeInfo nativeInfo = new XamarinNativeInfo(
				nativePlatform, nativeGenerator, nativeTargetFile, xfNativeTargetFile, xfRendererGeneratorFactory);

			if (!string.IsNullOrEmpty(nativeTargetFile))
			{
				log.LogMessage(MessageImportance.Low, "Processing output for '{0}' on {1} platform", nativeTargetFile, nativePlatform.ToString());
				// The native file path is combined with the project directory, as the renderer
				// file path later is.
				OutputResults results = await this.GenerateFileOutput(
					nativeGenerator.CreateTypeBuilder(),
					nativeGenerator.CancellationToken,
					log,
					outputFiles,
					Path.Combine(projectDir, nativeTargetFile));
				log.LogMessage(MessageImportance.Low, "Processed output for '{0}' on {1} platform", nativeTargetFile, nativePlatform.ToString());

				// A null result means the native output failed, so this platform gets no entry and
				// later no renderer.
				if (results == null)
					return false;

				if (results.GeneratedResources != null && results.GeneratedResources.Count > 0)
					log.LogWarning("There were {0} resources generated for the {1} platform but these are not currently used by the generator.", 
						results.GeneratedResources.Count, nativePlatform);
			}

			nativeInfos.Add(nativeInfo);

			return true;
		}

		private async Task<bool> ExecuteImpl(XamarinGeneratorParameters parameters, TaskLoggingHelper log, CancellationToken cancellationToken)
		{
			ApiGeneratorOptions options = ApiGeneratorOptions.InternalClassesInSeparateAssembly
				| ApiGeneratorOptions.UsePortableCompilerServicesNamespace;
			
			if (parameters.SkipPublicMembersWithNonPublicTypes)
				options |= ApiGeneratorOptions.SkipPublicMembersWithNonPublicTypes;

			// The wrapper sends log output from both the property map and the generators to the
			// MSBuild log.
			MSBuildLogger logger = new MSBuildLogger(log);
			var workspace = MSBuildWorkspace.Create(FromCSharpTranslator.GetPropertyMap(logger, parameters));

			log.LogMessage(MessageImportance.Low, "Opening project");
			var msBuildProject = await workspace.OpenProjectAsync(parameters.ProjectFilePath, cancellationToken: cancellationToken);
			log.LogMessage(MessageImportance.Low, "Opened project");

			log.LogMessage(MessageImportance.Low, "Getting initial compilation");
			Compilation compilation = await msBuildProject.GetCompilationAsync(cancellationToken: cancellationToken);
			log.LogMessage(MessageImportance.Low, "Got initial compilation");

			// Every relative output path is resolved against this directory.
			string projectDir = System.IO.Path.GetDirectoryName(parameters.ProjectFilePath);
			
			// One list is passed to every GenerateFileOutput call, so it builds up across all
			// platforms.
			List<string> outputFiles = new List<string>();

			// iOS, Android, UWP and the Forms generator share this info; the portable target gets
			// its own info that adds CreateIWidgetInternalImpl.
			ApiGeneratorInfo generatorInfo = new ApiGeneratorInfo(compilation, options, logger, cancellationToken);

			List<XamarinNativeInfo> nativeInfos = new List<XamarinNativeInfo>();

			// iOS
			await this.AddNativeInfo(nativeInfos, parameters, TargetPlatform.iOS, generatorInfo, log, outputFiles, projectDir,
				(xf, n) => new XamarinRendererIOSTypeBuilder(xf, n));

			// Android
			await this.AddNativeInfo(nativeInfos, parameters, TargetPlatform.Android, generatorInfo, log, outputFiles, projectDir,
				(xf, n) => new XamarinRendererAndroidTypeBuilder(xf, n));

			// UWP
			await this.AddNativeInfo(nativeInfos, parameters, TargetPlatform.UWP, generatorInfo, log, outputFiles, projectDir,
				(xf, n) => new XamarinRendererUWPTypeBuilder(xf, n));

			// PCL
			await this.AddNativeInfo(nativeInfos, parameters, TargetPlatform.XfPcl,
				new ApiGeneratorInfo(compilation, options | ApiGeneratorOptions.CreateIWidgetInternalImpl, logger, cancellationToken),
				log, outputFiles, projectDir,
				(xf, n) => new XamarinRendererPclTypeBuilder(xf, n));

			// .NET API
			if (!string.IsNullOrEmpty(parameters.XamarinFormsTargetFile))
			{
				string xfNativeFile = Path.Combine(projectDir, parameters.XamarinFormsTargetFile);

				// The cast assumes the factory returns a XamarinFormsApiGenerator for
				// TargetPlatform.XF; otherwise it throws InvalidCastException.
				XamarinFormsApiGenerator xfGenerator = (XamarinFormsApiGenerator)ApiGeneratorFactory.CreateGenerator(
					TargetPlatform.XF, generatorInfo);

				log.LogMessage(MessageImportance.Low, "Processing XamarinForms output for '{0}'", xfNativeFile);
				OutputResults xfResults = await this.GenerateFileOutput(
					xfGenerator.CreateTypeBuilder(),
					cancellationToken,
					log,
					outputFiles,
					xfNativeFile);
				log.LogMessage(MessageImportance.Low, "Processed XamarinForms output for '{0}'", xfNativeFile);
				// A failed Forms output stops the run before any renderer is built or any
				// suppressed member is logged.
				if (xfResults == null)
					return false;

				// Only platforms recorded by AddNativeInfo appear here, so a platform whose native
				// output failed gets no renderer.
				foreach (XamarinNativeInfo nativeInfo in nativeInfos)
				{

					if (string.IsNullOrEmpty(nativeInfo.XamarinFormsOutputFile))
					{
						log.LogMessage(MessageImportance.Low, "Skipping {0} XamarinForms Renderer - no output file was specified", nativeInfo.Platform.ToString());
						continue;
					}

					XamarinRendererTypeBuilder rendererTypeBuilder = nativeInfo.XfRendererGeneratorFactory(
						xfGenerator, nativeInfo.NativeGenerator);

					log.LogMessage(MessageImportance.Low, "Processing {0} XamarinForms Renderer output for '{1}'", nativeInfo.Platform.ToString(), nativeInfo.XamarinFormsOutputFile);
					// The renderer result is not checked, so the loop goes on to the next platform
					// whatever happens.
					OutputResults rendererResutls = await this.GenerateFileOutput(
						rendererTypeBuilder,
						cancellationToken,
						log,
						outputFiles,
						Path.Combine(projectDir, nativeInfo.XamarinFormsOutputFile));
					log.LogMessage(MessageImportance.Low, "Processed {0} XamarinForms Renderer output for '{1}'", nativeInfo.Platform.ToString(), nativeInfo.XamarinFormsOutputFile);
				}

				// The portable target is left out, and the Forms generator is appended under
				// TargetPlatform.XF. The query is lazy and is enumerated again for each member.
				var otherGenerators = 
					from n in nativeInfos
					where n.Platform != TargetPlatform.XfPcl
					select new { Generator = n.NativeGenerator, Platform = n.Platform };

				var allGenerators = otherGenerators.Concat(new[] { new { Generator = (ApiGenerator)xfGenerator, Platform = TargetPlatform.XF } });

				// Maps each member to a comma-separated list of the platforms that suppress it.
				// Example: suppressed on iOS and XF gives "iOS,XF", in the order iOS, Android,
				// UWP, then XF.
				Dictionary<ISymbol, string> suppressedMembers = new Dictionary<ISymbol, string>();
				foreach (var gen in xfGenerator.GeneratorTypes)
				{
					GeneratorTypeInfo typeInfo = gen.Value;
					// Types with a null info or without AutoGenerate are skipped.
					if (typeInfo != null && typeInfo.AutoGenerate)
					{
						foreach (var member in gen.Key.GetMembers())
						{
							// Only public, protected and protected-internal members are checked;
							// other accessibilities fall out of the switch.
							switch(member.DeclaredAccessibility)
							{
								case Accessibility.Public:
								case Accessibility.Protected:
								case Accessibility.ProtectedOrInternal:

									string xfSuppressStr = null;

									foreach (var generator in allGenerators)
									{
										if (generator.Generator.AttributeInfo.HasSuppressMemberAttribute(member))
										{
											// Adding an enum to a null string yields just its
											// name, so the first platform gets no leading comma.
											if (xfSuppressStr != null)
												xfSuppressStr += ",";

											xfSuppressStr += generator.Platform;
										}
									}

									if (xfSuppressStr != null)
										suppressedMembers[member] = xfSuppressStr;
									break;
							}
						}
					}
				}

				if (suppressedMembers.Count > 0)
				{
					log.LogMessage(MessageImportance.Low, "Suppressed Members:");
					// Sorting by type name and then member name keeps the log order stable.
					foreach (var entry in suppressedMembers.ToList().OrderBy(p => p.Key.ContainingType.Name).ThenBy(p => p.Key.Name))
					{
						log.LogMessage(MessageImportance.Low, entry.Key.ContainingType.Name + "." + entry.Key.Name + " - " + entry.Value);
					}
				}
			}

			// Returns true even when no Forms target was set and only native files, or nothing,
			// were produced.
			return true;
		}

		protected override bool ExecuteOverride(XamarinGeneratorParameters parameters, TaskLoggingHelper log)
		{
			// The token comes from the base class's token source.
			Task<bool> asyncTask = this.ExecuteImpl(parameters, log, _tokenSource.Token);
			// Wait blocks the build thread, and any failure is thrown wrapped in an
			// AggregateException.
			asyncTask.Wait();
			return asyncTask.Result;
		}
	}
}
