namespace Relativity.Transfer
{
	using System;
	using System.ComponentModel.Composition;

	/// <summary>
	/// The MEF metadata a transfer client exports with; the plug-in service reads it through
	/// <see cref="ITransferClientMetadata"/> before it creates a client.
	/// </summary>
	[MetadataAttribute]
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
	public sealed class TransferClientMetadataAttribute : Attribute, ITransferClientMetadata
	{
		public TransferClientAttributes Attributes { get; set; }

		public WellKnownTransferClient Client { get; set; }

		public string Company { get; set; }

		public string Copyright { get; set; }

		public string Description { get; set; }

		public string DisplayName { get; set; }

		public string Id { get; set; }

		public string Name { get; set; }

		public string Version { get; set; }
	}
}
