namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the metadata that describes a transfer client.
	/// </summary>
	public interface ITransferClientMetadata
	{
		/// <summary>
		/// Gets the classification attributes of the client.
		/// </summary>
		TransferClientAttributes Attributes { get; }

		/// <summary>
		/// Gets the <see cref="WellKnownTransferClient"/> representation of the client.
		/// </summary>
		WellKnownTransferClient Client { get; }

		/// <summary>
		/// Gets the name of the company that builds the transfer client.
		/// </summary>
		string Company { get; }

		/// <summary>
		/// Gets the copyright of the transfer client.
		/// </summary>
		string Copyright { get; }

		/// <summary>
		/// Gets the description of the transfer client.
		/// </summary>
		string Description { get; }

		/// <summary>
		/// Gets the human-readable name of the client.
		/// </summary>
		string DisplayName { get; }

		/// <summary>
		/// Gets the unique identifier of the client.
		/// </summary>
		string Id { get; }

		/// <summary>
		/// Gets the name of the client (<see cref="TransferClientConstants"/> for details)
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Gets the version of the transfer client.
		/// </summary>
		string Version { get; }
	}
}
