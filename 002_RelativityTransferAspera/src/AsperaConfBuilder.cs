/*
 * Renders an aspera.conf XML document from the configuration's meta, write, scan and read thread
 * counts and its resume suffix, then stores it as "aspera.conf" under the runtime paths' etc
 * directory. Build also records that file's location in the shared AsperaRuntimePaths object, so
 * code reading AsperaConfigFile depends on Build having run first. The file is rewritten only when
 * its trimmed text differs from the new contents, ignoring case. Any exception from the write is
 * caught, so Build still returns normally.
 */
namespace Relativity.Transfer.Aspera
{
	using System;
	using System.IO;
	using System.Text;

	/// <summary>
	/// Responsible for building the aspera.conf file for Aspera's client.
	/// </summary>
	internal class AsperaConfBuilder
	{
		/// <summary>
		/// The <see cref="AsperaRuntimePaths"/>.
		/// </summary>
		private readonly AsperaRuntimePaths paths = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaConfBuilder"/> class.
		/// </summary>
		/// <param name="paths">
		/// The <see cref="AsperaRuntimePaths"/>.
		/// </param>
		public AsperaConfBuilder(AsperaRuntimePaths paths)
		{
			if (paths == null)
			{
				throw new ArgumentNullException("paths");
			}
			this.paths = paths;
		}

		/// <summary>
		/// Builds the aspera.conf.
		/// </summary>
		/// <param name="configuration">
		/// The <see cref="AsperaClientConfiguration"/>.
		/// </param>
		public void Build(AsperaClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			IFileSystemService fileSystemService = ServiceObjectLocator.GetService<IFileSystemService>();
			// Set before the early return below, so the path is recorded even when the file is
			// left unchanged.
			this.paths.AsperaConfigFile = fileSystemService.Combine(this.paths.EtcDirectory, "aspera.conf");

			// create the Aspera config file
			StringBuilder template = new StringBuilder(
				"\r\n<?xml version='1.0' encoding='UTF-8'?>\r\n" +
				"<CONF version=\"2\">\r\n" +
				"    <default>\r\n" +
				"        <file_system>\r\n" +
				"            <meta_threads><@MetaThreadCount></meta_threads>\r\n" +
				"            <write_threads><@WriteThreadCount></write_threads>\r\n" +
				"            <scan_threads><@ScanThreadCount></scan_threads>\r\n" +
				"            <read_threads><@ReadThreadCount></read_threads>\r\n" +
				"            <resume_suffix><@ResumeSuffix></resume_suffix>\r\n" +
				"        </file_system>\r\n" +
				"    </default>\r\n" +
				"</CONF>");
			template.Replace("<@MetaThreadCount>", configuration.MetaThreadCount.ToString());
			template.Replace("<@WriteThreadCount>", configuration.WriteThreadCount.ToString());
			template.Replace("<@ScanThreadCount>", configuration.ScanThreadCount.ToString());
			template.Replace("<@ReadThreadCount>", configuration.ReadThreadCount.ToString());
			template.Replace("<@ResumeSuffix>", configuration.ResumeSuffix);

			this.paths.Create();
			// Trimming drops the template's leading CRLF, so the stored text starts with the XML
			// declaration; the existing text is trimmed the same way before comparing.
			string contents = template.ToString().Trim();
			if (fileSystemService.FileExists(this.paths.AsperaConfigFile))
			{
				string existingConfigFileText = fileSystemService.ReadAllText(this.paths.AsperaConfigFile);
				if (!string.IsNullOrEmpty(existingConfigFileText))
				{
					existingConfigFileText = existingConfigFileText.Trim();
				}

				// Ordinal and case-insensitive, so a file differing only in case, such as a resume
				// suffix ".ASPX" against ".aspx", counts as equal and is not rewritten.
				if (string.Compare(existingConfigFileText, contents, StringComparison.OrdinalIgnoreCase) == 0)
				{
					return;
				}
			}

			try
			{
				fileSystemService.WriteAllText(this.paths.AsperaConfigFile, contents);
			}
			catch (Exception)
			{
			}
		}
	}
}
