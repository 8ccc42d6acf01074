/*
 * Builds a MEF part catalog from the assemblies in the configured plugin directory, loading it
 * lazily the first time Parts is read. LoadPlugins lists the files matching the GlobalSettings
 * filter and search option and skips some of them by name. Each remaining file is wrapped in an
 * AssemblyCatalog and added to one AggregateCatalog only if it exposes parts. Load failures are
 * logged and recorded in Errors instead of being thrown. If no catalog was added, the executing
 * assembly itself is used, so parts stay available. Dispose releases the aggregate catalog.
 */
using System.Reflection;

namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.Composition.Hosting;
	using System.ComponentModel.Composition.Primitives;
	using System.Diagnostics.CodeAnalysis;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// MEF non recursive directory catalog which is capable of loading
	/// ilmerged or non ilmerged assemblies.
	/// </summary>
	internal class DirectoryCatalog2 : ComposablePartCatalog
	{
		private readonly ITransferLog log;
		private AggregateCatalog aggregateCatalog;

		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposed with aggregate catalog.")]
		private readonly List<string> errors = new List<string>();

		public DirectoryCatalog2(ITransferLog log)
		{
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.log = log;
			this.IlMergeSupport = false;
		}

		public IReadOnlyList<string> Errors => this.errors;

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Validated in the constructor.")]
		public override IQueryable<ComposablePartDefinition> Parts
		{
			get
			{
				// Loads only when no aggregate catalog exists. Because Dispose sets the field back
				// to null, a read after disposal triggers a fresh load.
				if (this.aggregateCatalog == null)
				{
					this.LoadPlugins();
				}

				return this.aggregateCatalog.Parts;
			}
		}

		public bool IlMergeSupport { get; set; }

		[SuppressMessage("Microsoft.Compiler", "CA1801:ReviewUnusedParameters", MessageId = "disposing", Justification = "Parameter is used to satisfy MEF virtual method signature.")]
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);

			if (disposing && this.aggregateCatalog != null)
			{
				this.aggregateCatalog.Dispose();
				this.aggregateCatalog = null;
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Part of a preservation compensation cycle - everything works without plugins.")]
		private void LoadPlugins()
		{
			// Cleared first so Errors only reflects the most recent load.
			this.errors.Clear();

			Assembly executingAssembly = Assembly.GetExecutingAssembly();
			string executingAssemblyFileName = executingAssembly.GetName().Name;

			this.aggregateCatalog = new AggregateCatalog();
			foreach (string file in Directory.EnumerateFiles(GlobalSettings.Instance.PluginDirectory, GlobalSettings.Instance.PluginFileNameFilter, GlobalSettings.Instance.PluginSearchOption))
			{
				string fileName = Path.GetFileName(file);
				if (string.IsNullOrEmpty(fileName))
				{
					continue;
				}

				// An empty match string lets every file through. Otherwise the file name must
				// contain it, ignoring case: a match of "Transfer" keeps
				// "Relativity.Transfer.Foo.dll".
				if (!string.IsNullOrEmpty(GlobalSettings.Instance.PluginFileNameMatch) && fileName.IndexOf(GlobalSettings.Instance.PluginFileNameMatch, StringComparison.OrdinalIgnoreCase) < 0)
				{
					continue;
				}

				string assemblyName = Path.GetFileNameWithoutExtension(file);
				// With IlMergeSupport on, the file whose name without extension equals the
				// executing assembly's name (ignoring case) is skipped. For example,
				// "relativity.transfer.dll" is skipped when the executing assembly is
				// "Relativity.Transfer".
				if (this.IlMergeSupport && string.Compare(assemblyName, executingAssemblyFileName, StringComparison.OrdinalIgnoreCase) == 0)
				{
					continue;
				}

				try
				{
					var catalog = new AssemblyCatalog(file);
					// ToList forces part discovery inside the try, so type-load failures are
					// caught here rather than later. Catalogs with zero parts are disposed instead
					// of kept.
					List<ComposablePartDefinition> parts = catalog.Parts.ToList();
					if (parts.Count > 0)
					{
						this.log.LogDebug("MEF - Assembly {AssemblyFileName} contains {PartsCount} parts.", fileName, parts.Count);
						this.aggregateCatalog.Catalogs.Add(catalog);
					}
					else
					{
						this.log.LogDebug("MEF - Assembly {AssemblyFileName} contains no parts.", fileName);
						catalog.Dispose();
					}
				}
				catch (BadImageFormatException ex)
				{
					this.errors.Add(ex.Message);
					this.log.LogWarning(ex, "MEF catalog - The '{0}' assembly is the wrong format.", file);
				}
				catch (Exception ex)
				{
					this.log.LogWarning(ex, "MEF catalog - Failed to load the {AssemblyFileName} assembly.", fileName);

					var reflectionException = ex as ReflectionTypeLoadException;
					// Any other failure is only logged. Only a ReflectionTypeLoadException
					// carrying loader exceptions adds entries to Errors: its own message, then one
					// entry per loader exception.
					if (reflectionException?.LoaderExceptions == null || reflectionException.LoaderExceptions.Length == 0)
					{
						continue;
					}

					this.errors.Add(reflectionException.Message);
					this.log.LogWarning(reflectionException, "MEF catalog - Failed to load the {AssemblyFile} assembly.", file);

					foreach (Exception loadException in reflectionException.LoaderExceptions)
					{
						this.errors.Add(loadException.Message);
						this.log.LogWarning(loadException, "MEF catalog - Assembly {AssemblyFileName} load exception.", fileName);
					}
				}
			}

			// This fallback means Parts never comes from an empty aggregate.
			if (this.aggregateCatalog.Catalogs.Count == 0)
			{
				this.aggregateCatalog.Catalogs.Add(new AssemblyCatalog(executingAssembly));
				this.log.LogDebug("MEF - No catalogs added from directory. Assuming ILMerge and adding the {AssemblyName} executing assembly.", executingAssemblyFileName);
			}
		}
	}
}
