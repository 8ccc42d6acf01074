using System;

namespace Relativity.Transfer.Http.Paths
{
	/// <summary>
	/// The http path status resolver interface.
	/// </summary>
	internal interface IHttpPathStatusResolver
	{
		/// <summary>
		/// The resolve.
		/// </summary>
		/// <param name="exception">
		/// The exception.
		/// </param>
		/// <returns>
		/// The <see cref="TransferPathStatus"/>.
		/// </returns>
		TransferPathStatus Resolve(Exception exception);
	}
}
