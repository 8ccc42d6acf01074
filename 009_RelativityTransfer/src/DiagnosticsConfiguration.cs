namespace Relativity.Transfer
{
	using System.Net;

	/// <summary>
	/// Represents the diagnostics configuration for transfer client instances.
	/// </summary>
	public class DiagnosticsConfiguration
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticsConfiguration"/> class.
		/// </summary>
		public DiagnosticsConfiguration()
			: this(new DiagnosticsContext())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticsConfiguration" /> class.
		/// </summary>
		public DiagnosticsConfiguration(DiagnosticsContext context)
			: this(context, new CookieContainer())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticsConfiguration" /> class.
		/// </summary>
		/// <param name="context">The diagnostics context.</param>
		/// <param name="container">The HTTP client cookie container.</param>
		public DiagnosticsConfiguration(DiagnosticsContext context, CookieContainer container)
		{
			// Context and container are stored without null checks. The shorter constructors
			// create a fresh context and cookie container, so cookies are shared only between
			// instances given the same container.
			this.Context = context;
			this.CookieContainer = container;
			// 300 seconds is five minutes.
			this.HttpTimeoutSeconds = 300.0d;
			// Defaults allow five HTTP attempts and three job attempts.
			this.MaxHttpRetryAttempts = 5;
			this.MaxJobRetryAttempts = 3;
			this.UseLegacyWebApi = false;
		}

		/// <summary>
		/// Gets the diagnostics context.
		/// </summary>
		public DiagnosticsContext Context { get; set; }

		/// <summary>
		/// Gets the HTTP client cookie container.
		/// </summary>
		public CookieContainer CookieContainer { get; set; }

		/// <summary>
		/// Gets or sets the HTTP timeout time in seconds.
		/// </summary>
		public double HttpTimeoutSeconds { get; set; }

		/// <summary>
		/// Gets or sets the maximum number of HTTP retry attempts.
		/// </summary>
		public int MaxHttpRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the maximum number of transfer job retry attempts.
		/// </summary>
		public int MaxJobRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether to use the legacy Web API services to interact with the Transfer server.
		/// </summary>
		/// <remarks>
		/// If <c>true</c>, only the legacy API will be used to interact with Transfer server endpoints. This is typically not a recommended scenario, because the legacy
		/// API should only be used to interact with older versions of Transfer that don't have support for the newer API.
		/// </remarks>
		public bool UseLegacyWebApi { get; set; }
	}
}
