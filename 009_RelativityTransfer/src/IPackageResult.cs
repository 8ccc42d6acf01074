using System;
using System.Collections.Generic;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the result of a successful package operation.
	/// </summary>
	public interface IPackageResult
	{
		/// <summary>
		/// Gets the amount of time it took to package all the files in a given package operation.
		/// </summary>
		TimeSpan PackageTime { get; }

		/// <summary>
		/// Gets the total amount of source files.
		/// </summary>
		long PackagedSourceFiles { get; }

		/// <summary>
		/// Gets the names of the package files.
		/// </summary>
		IList<string> PackageFileNames { get; }
	}
}
