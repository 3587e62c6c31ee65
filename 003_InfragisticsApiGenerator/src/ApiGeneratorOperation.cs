/*
 * Runs one API generation pass for an MSBuild task. It checks the task parameters and opens the
 * project through an MSBuildWorkspace. A platform-specific generator then builds the types, and
 * the result is written either into existing target files or as one ".g.cs" file per generated
 * unit in a folder. In file mode, formatted trees are compared with the current document text, and
 * only changed documents are carried into a single TryApplyChanges on the workspace. Generated
 * resources are serialized to a resx in memory and written only when the bytes differ. Execute
 * blocks on the async work and turns exceptions into logged errors and a false result, and Cancel
 * signals the shared token source.
 */
using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Security.Principal;
using System.Text;
using Microsoft.CodeAnalysis.MSBuild;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Emit;
using Microsoft.CodeAnalysis.Text;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System.Threading;
using System.Threading.Tasks;
using System.Resources;
using CompilerCore;
using Microsoft.CodeAnalysis.Formatting;
using Microsoft.CodeAnalysis.Options;
using Microsoft.CodeAnalysis.Recommendations;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Subclasses supply ExecuteOverride, which Execute calls inside exception handling; the shared
	/// helpers produce file or folder output and clear read-only flags before overwriting.
	/// </summary>
	public abstract class ApiGeneratorOperationBase<TParameters> : ITranslatorOperation<TParameters> where TParameters : TranslatorParameters
	{
		/// <summary>
		/// Created once per instance; Cancel triggers it, and the derived class passes its token
		/// into its async work.
		/// </summary>
		protected readonly CancellationTokenSource _tokenSource;

		protected abstract bool ExecuteOverride(TParameters parameters, TaskLoggingHelper log);

		public ApiGeneratorOperationBase()
		{
			_tokenSource = new CancellationTokenSource();
		}

		/// <summary>
		/// Builds an in-memory SaveDocumentWorkspace holding one empty project, adds whichever
		/// target files exist on disk, then delegates to the workspace-taking overload. A missing
		/// file is simply not added, so the delegate then logs an error for it and returns null.
		/// </summary>
		internal async Task<OutputResults> GenerateFileOutput(TypeBuilderBase typeBuilder, CancellationToken cancellationToken, TaskLoggingHelper log, List<string> outputFiles, string targetFilePath, string targetFileForPartialTypesPath)
		{
			var saveDocument = new SaveDocumentWorkspace();
			var project = saveDocument.AddProject("Test", LanguageNames.CSharp);
			SourceText targetFileText = null;
			SourceText targetFileForPartialTypesText = null;
			if (!string.IsNullOrEmpty(targetFilePath) && File.Exists(targetFilePath))
			{
				// The file is read inside a using so the handle is released before the workspace
				// later rewrites the same path.
				using (var fs = File.Open(targetFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
				{
					targetFileText = SourceText.From(fs);
				}
			}

			if (!string.IsNullOrEmpty(targetFileForPartialTypesPath) && File.Exists(targetFileForPartialTypesPath))
			{
				using (var fs = File.Open(targetFileForPartialTypesPath, FileMode.Open, FileAccess.Read, FileShare.Read))
				{
					targetFileForPartialTypesText = SourceText.From(fs);
				}
			}

			// When we opened the solution it would have also attempted to load the main target file which probably was incorrect
			// especially if a resx with localized strings was also included in the project. So instead we create a custom workspace
			// which has no projects loaded and add a project and add the files we need to test the generation with. Once the partial
			// types are generated they will be added to the real instance of the project below in once we save the changes back
			// to the real workspace.
			if (targetFileText != null)
			{
				project = project.AddDocument(Path.GetFileName(targetFilePath), targetFileText, filePath: targetFilePath).Project;
			}
			if (targetFileForPartialTypesText != null)
			{
				project = project.AddDocument(Path.GetFileName(targetFileForPartialTypesPath), targetFileForPartialTypesText, filePath: targetFileForPartialTypesPath).Project;
			}

			// Applying makes the added documents part of CurrentSolution; the project is fetched
			// again so later edits start from the instance this workspace knows about.
			saveDocument.TryApplyChanges(project.Solution);
			project = saveDocument.CurrentSolution.GetProject(project.Id);

			return await GenerateFileOutput(
				typeBuilder, 
				cancellationToken,
				log, 
				outputFiles, 
				saveDocument,
				project,
				targetFilePath, 
				targetFileForPartialTypesPath);
		}

		/// <summary>
		/// Finds the target documents by path and creates syntax roots with CompilationUnitFactory.
		/// It formats each root with tabs and replaces a document's text only when it differs.
		/// Edits accumulate in the captured project variable, and one TryApplyChanges on ws at the
		/// end persists them; any missing document logs an error and returns null.
		/// </summary>
		internal async Task<OutputResults> GenerateFileOutput(TypeBuilderBase typeBuilder, CancellationToken cancellationToken, TaskLoggingHelper log, List<string> outputFiles, Workspace ws, Project project, string targetFilePath, string targetFileForPartialTypesPath)
		{
			// We need to optionally override the use of tabs for file TAB characters. We need to use our own AdhocWorkspace
			// if we want to set this on the tabs up formatting optins to match the original file.
			// https://github.com/dotnet/roslyn/issues/3436
			AdhocWorkspace tempWorkspace = new AdhocWorkspace();
			// These tab-forcing options are used by every Format call below, so generated code is
			// indented with tabs.
			OptionSet options = tempWorkspace.Options;
			options = options.WithChangedOption(FormattingOptions.UseTabs, LanguageNames.CSharp, true);

			// Paths are matched case-insensitively and must equal the document's full path as the
			// project records it.
			var documentForMainTree = project.Documents.FirstOrDefault(f => string.Equals(f.FilePath, targetFilePath, StringComparison.InvariantCultureIgnoreCase));
			if (documentForMainTree == null && !string.IsNullOrEmpty(targetFilePath))
			{
				log.LogError("The TargetFile '{0}' does not exist or is not referenced by the project.", targetFilePath);
				return null;
			}
			Document documentForFilteredTypeTree = null;
			// Unlike the main file, a given partial-types path must be present in the project,
			// whether or not anything is generated for it.
			if(targetFileForPartialTypesPath != null)
			{
				documentForFilteredTypeTree = project.Documents.FirstOrDefault(f => string.Equals(f.FilePath, targetFileForPartialTypesPath, StringComparison.InvariantCultureIgnoreCase));
				if (documentForFilteredTypeTree == null)
				{
					log.LogError("The TargetFileForPartialTypes '{0}' is not referenced by the project.", targetFileForPartialTypesPath);
					return null;
				}
			}

			// format and write the updated compilation unit back to the file.
			Func<SyntaxNode, Document, System.Threading.Tasks.Task> formatAndUpdate = async (newNode, documentForNewNode) =>
			{
				// The lambda reassigns the outer project, so each call builds on the previous
				// edit. A later call must therefore receive a document taken from the updated
				// project.
				newNode = Formatter.Format(newNode, tempWorkspace, options, cancellationToken);

				log.LogMessage(MessageImportance.Low, "Getting original text for: " + documentForNewNode.FilePath);
				var originalText = await documentForNewNode.GetTextAsync(cancellationToken);

				// Wrapping the node in a new tree yields its complete text; ContentEquals compares
				// characters, so an identical result leaves the document untouched.
				var newTree = SyntaxFactory.SyntaxTree(newNode);
				log.LogMessage(MessageImportance.Low, "Getting new text for: " + documentForNewNode.FilePath);
				var newText = await newTree.GetTextAsync(cancellationToken);
				if (!newText.ContentEquals(originalText))
				{
					log.LogMessage(MessageImportance.Low, "Replacing document content for: " + documentForNewNode.FilePath);
					// File.GetAttributes throws on a missing path, so an empty file is created
					// first for the read-only check to work.
					if (!File.Exists(documentForNewNode.FilePath)) { File.Create(documentForNewNode.FilePath).Dispose(); }
					this.VerifyCanUpdateFile(documentForNewNode.FilePath, log);
					// WithText returns a new immutable document; keeping its Project carries the
					// change to the final apply.
					var newDocument = documentForNewNode.WithText(newText);
					project = newDocument.Project;
				}
				else
				{
					log.LogMessage(MessageImportance.Low, "Content is unchanged for:" + documentForNewNode.FilePath);
				}
			};
			// The flag is true only when a partial-types file was given; either returned root may
			// be null when nothing is generated for it.
			var results = CompilationUnitFactory.CreateSingleFileCompilationUnit(typeBuilder, targetFileForPartialTypesPath != null);
			var generatedResources = results.Resources;
			var mainRoot = results.MainRoot;
			var widgetRoot = results.InternalTypesRoot;

			if (mainRoot != null)
			{
				if (documentForMainTree == null)
				{
					log.LogError("There are results generated for the main target file but once was not specified.");
					return null;
				}
				log.LogMessage(MessageImportance.Low, "Formatting nodes");
				await formatAndUpdate(mainRoot, documentForMainTree);
				log.LogMessage(MessageImportance.Low, "Formatted nodes");
			}
			if (widgetRoot != null)
			{
				log.LogMessage(MessageImportance.Low, "Formatting partial type nodes");
				// Looked up again because formatting the main root may have replaced project, and
				// the older document would belong to the previous solution.
				documentForFilteredTypeTree = project.Documents.FirstOrDefault(f => string.Equals(f.FilePath, targetFileForPartialTypesPath, StringComparison.InvariantCultureIgnoreCase));
				await formatAndUpdate(widgetRoot, documentForFilteredTypeTree);
				log.LogMessage(MessageImportance.Low, "Formatted partial type nodes");
			}

			// write the changes back the original document.
			if (!ws.TryApplyChanges(project.Solution))
			{
				// A failed save is logged, but the resources are still returned.
				log.LogError("Unable to save the changes back to the solution.");
			}
			log.LogMessage(MessageImportance.Low, "Applied changes to files.");

			return new OutputResults(generatedResources);
		}

		/// <summary>
		/// Writes each generated unit to targetFolder as key + ".g.cs", e.g. key "Foo" becomes
		/// "Foo.g.cs". Unlike file mode, files are always overwritten without a content comparison.
		/// Each path is recorded in outputFiles. Cancellation is checked after each file, so files
		/// written before a cancel remain.
		/// </summary>
		internal async Task<OutputResults> GenerateFolderOutput(TypeBuilderBase typeBuilder, CancellationToken cancellationToken, TaskLoggingHelper log, List<string> outputFiles, string targetFolder)
		{
			if (string.IsNullOrEmpty(targetFolder))
			{
				log.LogError("TargetFolder was not provided");
				return null;
			}

			AdhocWorkspace tempWorkspace = new AdhocWorkspace();
			OptionSet options = tempWorkspace.Options;
			options = options.WithChangedOption(FormattingOptions.UseTabs, LanguageNames.CSharp, true);
			Dictionary<string, object> generatedResources = null;

			var results = CompilationUnitFactory.CreateSeparateCompilationUnits(typeBuilder, true, true);

			generatedResources = results.Resources;

			foreach (var file in results.Files)
			{
				var syntax = Formatter.Format(file.Value, tempWorkspace, options, cancellationToken);
				var targetFile = Path.Combine(targetFolder, file.Key + ".g.cs");
				log.LogMessage(MessageImportance.Low, "Formatting nodes for " + targetFile);
				if (File.Exists(targetFile))
				{
					this.VerifyCanUpdateFile(targetFile, log);
				}
				// File.Create truncates an existing file, so the new text fully replaces the old.
				using (var outfs = File.Create(targetFile))
				using (StreamWriter outfs2 = new StreamWriter(outfs))
				{
					syntax.WriteTo(outfs2);
				}
				outputFiles.Add(targetFile);
				cancellationToken.ThrowIfCancellationRequested();
				log.LogMessage(MessageImportance.Low, "Formatted nodes for " + targetFile);
			}

			return new OutputResults(generatedResources);
		}

		/// <summary>
		/// Carries the generated resources back to ExecuteImpl, which writes them to the resx.
		/// </summary>
		internal class OutputResults
		{
			internal readonly Dictionary<string, object> GeneratedResources;

			internal OutputResults(Dictionary<string, object> generatedResources)
			{
				this.GeneratedResources = generatedResources;
			}
		}

		/// <summary>
		/// Returns true when the file is not read-only or the flag could be cleared. If clearing
		/// fails for any reason, it logs an error naming the file and returns false. The path must
		/// exist, because GetAttributes throws otherwise.
		/// </summary>
		protected bool VerifyCanUpdateFile(string path, TaskLoggingHelper log)
		{
			if ((File.GetAttributes(path) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
			{
				try
				{
					File.SetAttributes(path, File.GetAttributes(path) & ~FileAttributes.ReadOnly);
				}
				catch
				{
					log.LogError("", "", "", path, 0, 0, 0, 0, "The file '{0}' ({1}) needs to be updated and is currently read-only. The API Generator was unable to change the read-only state of the file.", System.IO.Path.GetFileName(path), path);
					return false;
				}
			}
			return true;
		}

		public virtual void Cancel()
		{
			_tokenSource.Cancel();
		}

		/// <summary>
		/// ExecuteOverride blocks on a task, so async failures arrive wrapped in an
		/// AggregateException. Inner exceptions are logged one by one, except
		/// UnauthorizedAccessException, which returns false silently here and when thrown directly.
		/// Every caught exception yields false.
		/// </summary>
		public bool Execute(TParameters parameters, TaskLoggingHelper log)
		{
			try
			{
                var executeResult = ExecuteOverride(parameters, log);
				return executeResult;
			}
			catch (AggregateException e)
			{
				foreach (var ex in e.InnerExceptions.Where(x => !(x is UnauthorizedAccessException)))
				{
					log.LogErrorFromException(ex);
				}

				return false;
			}
			catch (UnauthorizedAccessException)
			{
				return false;
			}
			catch (Exception e)
			{
				log.LogErrorFromException(e);
				return false;
			}
		}
	}

	/// <summary>
	/// A workspace with no backing project system that accepts added and changed documents and
	/// writes changed text straight to disk.
	/// </summary>
	class SaveDocumentWorkspace : Workspace
	{
		internal SaveDocumentWorkspace() : base(Microsoft.CodeAnalysis.Host.Mef.MefHostServices.DefaultHost, "Custom")
		{
		}

		protected override void ApplyProjectChanges(ProjectChanges projectChanges)
		{
			base.ApplyProjectChanges(projectChanges);
		}

		/// <summary>
		/// Allowing AddDocument and ChangeDocument lets TryApplyChanges accept the documents added
		/// in GenerateFileOutput and their text edits; other kinds follow the base rules.
		/// </summary>
		public override bool CanApplyChange(ApplyChangesKind feature)
		{
			if (feature == ApplyChangesKind.AddDocument || feature == ApplyChangesKind.ChangeDocument)
			{
				return true;
			}

			return base.CanApplyChange(feature);
		}

		public override bool CanOpenDocuments
		{
			get { return true; }
		}


		/// <summary>
		/// Blocks on the text and overwrites the file with append off, using UTF-8 without a byte
		/// order mark.
		/// </summary>
		protected override void OnDocumentTextChanged(Document document)
		{
			// Write the changed text directly to the file, without a byte order mark.
			var text = document.GetTextAsync().Result;
			using (var writer = new StreamWriter(document.FilePath, false, new UTF8Encoding(false)))
			{
				text.Write(writer);
			}
		}

		/// <summary>
		/// OnProjectAdded registers the empty project directly in the current solution, with the
		/// name used as both project and assembly name, without going through TryApplyChanges.
		/// </summary>
		internal Project AddProject(string name, string language)
		{
			var id = ProjectId.CreateNewId();
			var pi = ProjectInfo.Create(id, VersionStamp.Create(), name, name, language);
			this.OnProjectAdded(pi);

			return this.CurrentSolution.GetProject(pi.Id);
		}
	}

	public class ApiGeneratorOperation : ApiGeneratorOperationBase<ApiGeneratorTask.GeneratorParameters>
	{
        public ApiGeneratorOperation()
        {
        }

        /// <summary>
        /// Parses the platform case-insensitively and requires exactly one of TargetFile and
        /// TargetFolder. It resolves paths against the project directory, builds option flags,
        /// opens the project, logs its references, generates output and finally writes the resx.
        /// </summary>
        async Task<bool> ExecuteImpl(ApiGeneratorTask.GeneratorParameters parameters, TaskLoggingHelper log, CancellationToken cancellationToken)
        {

			TargetPlatform platform;
			if (!Enum.TryParse(parameters.TargetPlatform, /*ignoreCase*/true, out platform))
			{
				log.LogError("The 'TargetPlatform' should be one of the available platform groups: {0}. Actual:'{1}'", string.Join(",", Enum.GetNames(typeof(TargetPlatform))), parameters.TargetPlatform);
				return false;
			}

			var projectDir = Path.GetDirectoryName(parameters.ProjectFilePath);
			// Equal emptiness tests mean both are set or neither is; for example, both empty gives
			// true == true, which is rejected.
			if (string.IsNullOrEmpty(parameters.TargetFile) == string.IsNullOrEmpty(parameters.TargetFolder))
			{
				log.LogError("The 'TargetFile' or 'TargetFolder' must be specified but not both. TargetFile:'{0}', TargetFolder:'{1}'", parameters.TargetFile, parameters.TargetFolder);
				return false;
			}

			string targetFolder = null;
			string targetFilePath = null;
			if (!string.IsNullOrEmpty(parameters.TargetFolder))
			{
				if (!string.IsNullOrEmpty(parameters.TargetFileForPartialTypes))
				{
					log.LogError("The optional 'TargetFileForPartialTypes' was specified but cannot be used with the 'TargetFolder' - only when using the 'TargetFile'.");
					return false;
				}
				// Path.Combine returns the second path as is when it is rooted, so an absolute
				// TargetFolder ignores projectDir.
				targetFolder = Path.Combine(projectDir, parameters.TargetFolder);
				if (!Directory.Exists(targetFolder))
				{
					Directory.CreateDirectory(targetFolder);
				}
			}
			else
			{
				targetFilePath = Path.Combine(projectDir, parameters.TargetFile);
			}
			var targetFileForPartialTypesPath = string.IsNullOrEmpty(parameters.TargetFileForPartialTypes)
				? null
				: Path.Combine(projectDir, parameters.TargetFileForPartialTypes);

			// Every platform starts with this flag; only WF and Core add the portable namespace
			// flag.
			var options = ApiGeneratorOptions.CreateIWidgetInternalImpl;

			switch (platform)
			{
				case TargetPlatform.WF:
				case TargetPlatform.Core:
					options |= ApiGeneratorOptions.UsePortableCompilerServicesNamespace;
					break;
			}

			if (parameters.SkipPublicMembersWithNonPublicTypes)
			{
				options |= ApiGeneratorOptions.SkipPublicMembersWithNonPublicTypes;
			}

			if (!string.IsNullOrEmpty(parameters.TargetResxFile))
			{
				log.LogMessage(MessageImportance.Low, string.Format("TargetResxFile '{0}' specified. Description attributes will be generated.", parameters.TargetResxFile));
				options |= ApiGeneratorOptions.IncludeDescriptionAttributes;
			}

            var logger = new Infragistics.Translator.MSBuildLogger(log);
			var globalProperties = Infragistics.Translator.FromCSharpTranslator.GetPropertyMap(logger, parameters);
			// The property map is passed as global properties so the project is evaluated with
			// them when opened.
			var ws = MSBuildWorkspace.Create(globalProperties);
			log.LogMessage(MessageImportance.Low, "Opening project");
			var project = await ws.OpenProjectAsync(parameters.ProjectFilePath, cancellationToken);
			log.LogMessage(MessageImportance.Low, "Opened project");
			log.LogMessage(MessageImportance.Low, "Getting initial compilation");
			var compiler = await project.GetCompilationAsync(cancellationToken);
			log.LogMessage(MessageImportance.Low, "Got initial compilation");
			log.LogMessage(MessageImportance.Low, "[Start] Compilation References:");
			// Diagnostic only: each reference is logged by kind at low importance.
			foreach (var reference in compiler.References)
			{
				var ccr = reference as CompilationReference;
				var pefr = reference as PortableExecutableReference;
				var unr = reference as UnresolvedMetadataReference;
				if (ccr != null)
				{
					var sb = new StringBuilder();
					sb.AppendLine("\tCryptoKeyFile:" + ccr.Compilation.Options.CryptoKeyFile);
					sb.AppendLine("\tCryptoPublicKey:" + ccr.Compilation.Options.CryptoPublicKey);
					sb.AppendLine("\tAssembly:" + ccr.Compilation.Assembly.ToString());
					log.LogMessage(MessageImportance.Low, "Project Reference to:" + ccr.Display + Environment.NewLine + sb.ToString());
				}
				else if (pefr != null)
				{
					log.LogMessage(MessageImportance.Low, "Assembly Reference to:" + pefr.FilePath);
				}
				else if (unr != null)
				{
					log.LogMessage(MessageImportance.Low, "Unresolved Reference to:" + unr.Reference);
				}
				else
				{
					log.LogMessage(MessageImportance.Low, "Unknown/unexpected reference to:" + reference.ToString());
				}
			}
			log.LogMessage(MessageImportance.Low, "[End] Compilation References:");

			var info = new ApiGeneratorInfo(compiler, options, logger, cancellationToken, parameters.LocalizedAttributeNamespace);
			var generator = ApiGeneratorFactory.CreateGenerator(platform, info);
			var outputFiles = new List<string>();

			var typeBuilder = generator.CreateTypeBuilder();
			// File mode uses the MSBuildWorkspace and its opened project, so the final
			// TryApplyChanges goes to that workspace; the generator's token is passed on instead
			// of the one given to this method.
			var results = string.IsNullOrEmpty(targetFolder)
				? await GenerateFileOutput(typeBuilder, generator.CancellationToken, log, outputFiles, ws, project, targetFilePath, targetFileForPartialTypesPath)
				: await GenerateFolderOutput(typeBuilder, generator.CancellationToken, log, outputFiles, targetFolder);

			// Make the results available to the task which called this.
			parameters.OutputSourceFiles = outputFiles.ToArray();

			if (results == null)
			{
				return false;
			}

			// the resources already exist when this completes, the Generate is just to write it out to the file
			var generatedResources = results.GeneratedResources;

			// Resources are sorted by key, so an unchanged set yields identical bytes, and the
			// comparison below can skip rewriting the resx and keep its timestamp.
			if (!string.IsNullOrEmpty(parameters.TargetResxFile))
			{
				var memStream = new MemoryStream();
				var writer = new ResXResourceWriter(memStream);
				foreach (var pair in generatedResources.OrderBy(p => p.Key))
				{
					writer.AddResource(pair.Key, pair.Value);
				}
				writer.Generate();
				var mustWrite = true;
				var targetResxPath = Path.Combine(projectDir, parameters.TargetResxFile);

				// Differing lengths force a write; equal lengths are compared byte by byte, and
				// the first mismatch forces a write.
				if (File.Exists(targetResxPath))
				{
					mustWrite = false;
					using (var fs1 = File.OpenRead(targetResxPath))
					{
						if (fs1.Length != memStream.Length)
						{
							mustWrite = true;
						}
						else
						{
							memStream.Position = 0;
							using (BufferedStream bsfs2 = new BufferedStream(fs1))
							{
								for (long i = 0; i < memStream.Length; i++)
								{
									if (memStream.ReadByte() != bsfs2.ReadByte())
									{
										mustWrite = true;
										break;
									}
								}
							}
						}
					}
					if (mustWrite)
					{
						// check if we can overwrite. if not, return a failure.
						if (!this.VerifyCanUpdateFile(targetResxPath, log))
						{
							return false;
						}
					}
				}
				log.LogMessage(MessageImportance.Low, string.Format("Generated {0} resources for '{1}'.", generatedResources.Count, targetResxPath));
				if (mustWrite)
				{
					// File.Create truncates the file, and Flush(true) pushes the data through to
					// disk before the stream closes.
					using (var outstream = File.Create(targetResxPath))
					{
						// Write the memory stream to the file.
						memStream.Position = 0;
						memStream.CopyTo(outstream);
						outstream.Flush(true);
					}
					log.LogMessage(MessageImportance.Low, string.Format("Updated resource file '{0}'.", targetResxPath));
				}

			}
			return true;
		}

        protected override bool ExecuteOverride(ApiGeneratorTask.GeneratorParameters parameters, TaskLoggingHelper log)
        {
            // Wait surfaces faults as an AggregateException, which Execute unpacks; Result is read
            // only after the task has finished.
            var task =  ExecuteImpl(parameters, log, this._tokenSource.Token);
            task.Wait();
			return task.Result;
        }
    }
}
