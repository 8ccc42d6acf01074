using System;

namespace Relativity.Services.Proxy.Async
{
	/// <summary>
	/// The server's receipt for a long-running call, naming the request it runs.
	/// </summary>
	public class LRPTicket
	{
		public Guid RequestId { get; set; }
	}

	/// <summary>
	/// Sent as the last argument of a long-running call: the request's id and whether progress and cancellation are used.
	/// </summary>
	public class LRPOptions
	{
		public Guid RequestId { get; set; }

		public bool UseProgress { get; set; }

		public bool UseCancellation { get; set; }
	}

	/// <summary>
	/// The result of a long-running call (the hub's "onResult").
	/// </summary>
	public class ResultResponse<T>
	{
		public LRPTicket Ticket { get; set; }

		public T Result { get; set; }
	}

	/// <summary>
	/// The fault of a long-running call (the hub's "onError").
	/// </summary>
	public class ErrorResponse
	{
		public ServiceExceptionWrapper Error { get; set; }
	}

	/// <summary>
	/// One progress report of a long-running call (the hub's "onProgress").
	/// </summary>
	public class ProgressResponse<T>
	{
		public T Message { get; set; }
	}

	/// <summary>
	/// The server's answer to a cancelled long-running call.
	/// </summary>
	public class CancellationResponse
	{
	}
}
