// Stand-in for the product maker's ambient-data package (Relativity.AmbientData), which is not
// to be had: the operation ID and context that flow with the current call, which the logger adds
// to every event. Only the members part 023 calls, kept in the logical call context.
using System;
using System.Threading;

namespace Relativity.AmbientData
{
	public static class Ambient
	{
		private static readonly AsyncLocal<Guid> _operationId = new AsyncLocal<Guid>();
		private static readonly AsyncLocal<string> _operationContext = new AsyncLocal<string>();

		/// <summary>The operation the current call belongs to; flows into tasks it starts.</summary>
		public static Guid OperationID
		{
			get => _operationId.Value;
			set => _operationId.Value = value;
		}

		/// <summary>What the current operation is, as its starter named it.</summary>
		public static string OperationContext
		{
			get => _operationContext.Value ?? string.Empty;
			set => _operationContext.Value = value;
		}
	}
}
