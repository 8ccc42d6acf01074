/*
 * Extension methods that add the transfer request's job id and client request id to each log
 * message. Every request-aware method appends RequestTemplate to the caller's template and passes
 * its values through WithRequest, which puts the two request values after the caller's own values.
 * The two request values are inserted ahead of a trailing LogRedaction marker, so the marker stays
 * last. When the log is null, the call is skipped and WithRequest never runs.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Linq;

	/// <summary>
	/// Log calls that tag each message with the transfer request it belongs to.
	/// </summary>
	public static class TransferLogExtensions
	{
		/// <summary>
		/// The placeholders are filled by position, so JobId and ClientRequestId must come right
		/// after the values that the caller's template uses.
		/// </summary>
		private const string RequestTemplate = " [Job {JobId}, Request {ClientRequestId}]";

		public static void LogTransferInformation(this ITransferLog log, ITransferRequest request, string messageTemplate, params object[] propertyValues)
		{
			log?.LogInformation(messageTemplate + RequestTemplate, WithRequest(request, propertyValues));
		}

		public static void LogTransferWarning(this ITransferLog log, ITransferRequest request, string messageTemplate, params object[] propertyValues)
		{
			log?.LogWarning(messageTemplate + RequestTemplate, WithRequest(request, propertyValues));
		}

		public static void LogTransferWarning(this ITransferLog log, Exception exception, ITransferRequest request, string messageTemplate, params object[] propertyValues)
		{
			log?.LogWarning(exception, messageTemplate + RequestTemplate, WithRequest(request, propertyValues));
		}

		public static void LogTransferError(this ITransferLog log, ITransferRequest request, string messageTemplate, params object[] propertyValues)
		{
			log?.LogError(messageTemplate + RequestTemplate, WithRequest(request, propertyValues));
		}

		public static void LogTransferError(this ITransferLog log, Exception exception, ITransferRequest request, string messageTemplate, params object[] propertyValues)
		{
			log?.LogError(exception, messageTemplate + RequestTemplate, WithRequest(request, propertyValues));
		}

		public static void LogTransferStatistics(this ITransferLog log, ITransferRequest request, ITransferStatistics statistics)
		{
			// A null statistics object writes nothing, even when the log is present.
			if (statistics == null)
			{
				return;
			}

			// Wrapping the statistics in an array lets WithRequest put it first, filling
			// {Statistics}, with the job and request ids after it.
			log?.LogInformation("{Statistics}" + RequestTemplate, WithRequest(request, new object[] { statistics }));
		}

		public static void LogStatistics(this ITransferLog log, ITransferStatistics statistics)
		{
			if (statistics == null)
			{
				return;
			}

			log?.LogInformation("{Statistics}", statistics);
		}

		private static object[] WithRequest(ITransferRequest request, object[] propertyValues)
		{
			// The request's values follow the message's own; a redaction marker stays last.
			object[] values = propertyValues ?? new object[0];
			// Example: values {"a", redaction} give count 1 and become {"a", JobId,
			// ClientRequestId, redaction}. Null or empty values become {JobId, ClientRequestId}. A
			// null request gives null for both ids.
			int count = values.Length > 0 && values[values.Length - 1] is LogRedaction ? values.Length - 1 : values.Length;
			return values.Take(count)
				.Concat(new object[] { request?.JobId, request?.ClientRequestId })
				.Concat(values.Skip(count))
				.ToArray();
		}
	}
}
