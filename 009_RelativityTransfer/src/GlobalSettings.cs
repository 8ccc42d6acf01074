/*
 * Holds the process-wide transfer settings as one lazily created, mutable instance reached through
 * Instance. The private constructor sets every default. Any setter, or any change to one of the
 * three get-only lists, applies to every later reader.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Net;
	using System.Security.Cryptography;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// The application-wide settings shared by every transfer client and job.
	/// </summary>
	public sealed class GlobalSettings : IGlobalSettings
	{
		/// <summary>
		/// Lazy&lt;T&gt; with its default mode builds the single instance on first access to
		/// Instance, in a thread-safe way.
		/// </summary>
		private static readonly Lazy<GlobalSettings> Lazy = new Lazy<GlobalSettings>(() => new GlobalSettings());

		private GlobalSettings()
		{
			this.ApplicationName = "Relativity.Transfer";
			this.CacheExpiration = TimeSpan.FromHours(1);
			this.CloudFileShareRegexPatterns = new List<string>();
			this.CommandLineModeEnabled = false;
			// These codes and the message function below go together. A code added here without a
			// matching case below gets an empty detailed message.
			this.FatalHttpStatusCodes = new List<HttpStatusCode> { HttpStatusCode.BadRequest, HttpStatusCode.Unauthorized, HttpStatusCode.Forbidden, HttpStatusCode.NotFound };
			// Any code not listed maps to string.Empty.
			this.FatalHttpStatusCodeDetailedMessage = code => code switch
			{
				HttpStatusCode.BadRequest => CoreStrings.HttpBadRequestFatalMessage,
				HttpStatusCode.Unauthorized => CoreStrings.HttpUnauthorizedFatalMessage,
				HttpStatusCode.Forbidden => CoreStrings.HttpForbiddenFatalMessage,
				HttpStatusCode.NotFound => CoreStrings.HttpNotFoundFatalMessage,
				_ => string.Empty
			};
			// The same pairing as for the HTTP codes: only TrustFailure has a detailed message.
			this.FatalWebExceptionStatusCodes = new List<WebExceptionStatus> { WebExceptionStatus.TrustFailure };
			this.FatalWebExceptionStatusCodeDetailedMessage = status => status == WebExceptionStatus.TrustFailure ? CoreStrings.WebExceptionTrustFailureMessage : string.Empty;
			// The 10L keeps the product in long: 10 × 1024³ = 10737418240 bytes (10 GiB), which
			// would overflow an int.
			this.MaxBytesPerBatch = 10L * 1024 * 1024 * 1024;
			this.MaxFilesPerBatch = 50000;
			this.MemoryProtectionScope = MemoryProtectionScope.SameProcess;
			// By default, plugins are the "*.dll" files directly in the application base directory
			// whose names match "Relativity.Transfer".
			this.PluginDirectory = AppDomain.CurrentDomain.BaseDirectory;
			this.PluginFileNameFilter = "*.dll";
			this.PluginFileNameMatch = "Relativity.Transfer";
			this.PluginSearchOption = SearchOption.TopDirectoryOnly;
			// Interval settings are given in seconds as doubles, so fractions are allowed.
			this.PrecalcCheckIntervalSeconds = 1;
			this.SkipTooLongPaths = false;
			this.StatisticsLogEnabled = false;
			this.StatisticsLogIntervalSeconds = 2;
			this.StatisticsMaxSamples = 8;
			this.TempDirectory = Path.GetTempPath();
			this.ValidateResolvedPaths = true;
		}

		public static GlobalSettings Instance => Lazy.Value;

		public string ApplicationName { get; set; }

		public TimeSpan CacheExpiration { get; set; }

		/// <summary>
		/// Get-only, so callers can change the contents of this list but cannot replace it.
		/// </summary>
		public IList<string> CloudFileShareRegexPatterns { get; }

		public bool CommandLineModeEnabled { get; set; }

		public IList<HttpStatusCode> FatalHttpStatusCodes { get; }

		public Func<HttpStatusCode, string> FatalHttpStatusCodeDetailedMessage { get; set; }

		public IList<WebExceptionStatus> FatalWebExceptionStatusCodes { get; }

		public Func<WebExceptionStatus, string> FatalWebExceptionStatusCodeDetailedMessage { get; set; }

		public long MaxBytesPerBatch { get; set; }

		public int MaxFilesPerBatch { get; set; }

		public MemoryProtectionScope MemoryProtectionScope { get; set; }

		public string PluginDirectory { get; set; }

		public string PluginFileNameFilter { get; set; }

		public string PluginFileNameMatch { get; set; }

		public SearchOption PluginSearchOption { get; set; }

		public double PrecalcCheckIntervalSeconds { get; set; }

		public bool SkipTooLongPaths { get; set; }

		public bool StatisticsLogEnabled { get; set; }

		public double StatisticsLogIntervalSeconds { get; set; }

		public int StatisticsMaxSamples { get; set; }

		public string TempDirectory { get; set; }

		public bool ValidateResolvedPaths { get; set; }
	}
}
