namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// Represents a connection check result.
	/// </summary>
	public class ConnectionCheckResult : IConnectionCheckResult
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ConnectionCheckResult"/> class.
		/// </summary>
		/// <param name="healthCheckDetail">
		/// A collection of client specified health check detail information.
		/// </param>
		public ConnectionCheckResult(IDictionary<string, object> healthCheckDetail)
		{
			if (healthCheckDetail == null)
			{
				throw new ArgumentNullException(nameof(healthCheckDetail));
			}

			// The dictionary is stored by reference, so later writes by the caller show up in
			// HealthCheckDetail.
			this.HealthCheckDetail = healthCheckDetail;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ConnectionCheckResult"/> class.
		/// </summary>
		public ConnectionCheckResult() : this(new Dictionary<string, object>())
		{
		}

		/// <summary>
		/// Gets or sets the client identifier.
		/// </summary>
		public Guid ClientId { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the connection check was successful.
		/// </summary>
		public bool IsSuccessful { get; set; }

		/// <summary>
		/// Gets or sets the error message.
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// Gets a collection of client specified health check detail information.
		/// </summary>
		public IDictionary<string, object> HealthCheckDetail { get; }
	}
}
