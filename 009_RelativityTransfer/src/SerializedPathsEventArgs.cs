using System;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the event arguments that carry a serialized batch.
	/// </summary>
	public class SerializedPathsEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="SerializedPathsEventArgs" /> class.
		/// </summary>
		/// <param name="batch">The object being passed in.</param>
		/// <exception cref="ArgumentNullException">
		/// batch cannot be null
		/// </exception>
		public SerializedPathsEventArgs(SerializedBatch batch)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}

			// The batch is stored as given, not copied, so all handlers see the same instance.
			this.Batch = batch;
		}

		/// <summary>
		/// Gets the serialized batch.
		/// </summary>
		/// <value>The batch.</value>
		public SerializedBatch Batch { get; }
	}
}
