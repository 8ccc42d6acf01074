namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the known package libraries
	/// </summary>
	public enum WellKnownPackageLibrary
	{
		/// <summary>
		/// Unassigned type.
		/// </summary>
		Unassigned = 0,

		/// <summary>
		/// A RCC package library.
		/// </summary>
		Rcc = 1,

		/// <summary>
		/// A third party package library.
		/// </summary>
		ThirdParty = 2,
	}
}
