namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Defines the platforms an Aspera runtime file resource applies to.
	/// </summary>
	internal enum AsperaResourceType
	{
		/// <summary>
		/// The resource applies to every platform.
		/// </summary>
		Universal = 0,
	}
}
