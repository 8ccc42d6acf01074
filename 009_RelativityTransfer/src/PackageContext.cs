namespace Relativity.Transfer
{
	/// <summary>
	/// The context handed to an <see cref="IPackageLibrary"/> when it packages a request's files;
	/// no member of it is read in this tree.
	/// </summary>
	public sealed class PackageContext
	{
	}
}
