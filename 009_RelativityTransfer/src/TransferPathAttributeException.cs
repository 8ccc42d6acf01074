namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// The transfer path attributes exception.
	/// </summary>
	[Serializable]
	public class TransferPathAttributeException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPathAttributeException"/> class.
		/// </summary>
		public TransferPathAttributeException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPathAttributeException"/> class.
		/// </summary>
		/// <param name="message">The exception message.</param>
		public TransferPathAttributeException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPathAttributeException"/> class.
		/// </summary>
		/// <param name="message">The exception message.</param>
		/// <param name="innerException">An inner exception.</param>
		public TransferPathAttributeException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPathAttributeException"/> class.
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The serialization root context.</param>
		protected TransferPathAttributeException(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
	}
}
