namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Encapsulates attributes of the <see cref="TransferPath"/> instance.
	/// Enumeration members can be packed (using bitwise operations).
	/// </summary>
	[Flags]
	public enum TransferPathAttributes
	{
		/// <summary>
		/// No attribute.
		/// Should be used internally to make sure the mask is not empty
		/// in a first bitwise operation.
		/// </summary>
		None = 1 << 0,

		/// <summary>
		/// Mask with file attribute type.
		/// </summary>
		File = 1 << 1,

		/// <summary>
		/// Mask with directory attribute type.
		/// </summary>
		Directory = 1 << 2,

		/// <summary>
		/// Mask for indicating an empty directory.
		/// </summary>
		Empty = 1 << 3,
	}
}
