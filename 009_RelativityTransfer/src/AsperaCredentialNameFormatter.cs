using System;
using System.Diagnostics.CodeAnalysis;
namespace Relativity.Transfer
{
#pragma warning disable SA1204 // Static elements must appear before instance elements - we want the member fields to be at the top for better context understanding.
	/// <summary>
	/// Provides methods to work with Aspera and AsperaForRelativity transfer credentials.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Maintainability",
		"CA1506:AvoidExcessiveClassCoupling",
		Justification = "This class has unused fields and methods that we need in the Workspace and Release 10 / 2017 branches."
	)]
	internal static class AsperaCredentialNameFormatter
	{
		/// <summary>
		/// Gets the unique AsperaNames name for file share cloud instances.
		/// </summary>
		/// <param name="tenantId">The tenant Id.</param>
		/// <param name="fileShareNumber">The file share number.</param>
		/// <returns>The full host name for the Aspera credential.</returns>
		public static string GetTransferCredentialName(string tenantId, int fileShareNumber)
		{
			// The tenant id is upper-cased, e.g. "abc" with share 1 gives "ABC-Aspera-files".
			var name = $"{tenantId.ToUpperInvariant()}-Aspera-files";
			// Share 1 gets no suffix; share 3 gives "ABC-Aspera-files3".
			if (fileShareNumber > 1)
			{
				name += fileShareNumber.ToString();
			}

			return name;
		}

		/// <summary>
		/// Formats the transfer credential name.
		/// </summary>
		/// <param name="name">The name to format.</param>
		/// <returns>The cloud-transformed name.</returns>
		/// <exception cref="ArgumentNullException">The <paramref name="name"/> is <c>null</c> or empty.</exception>
		public static string FormatTransferCredentialName(string name)
		{
			// Empty as well as null is rejected, both with ArgumentNullException.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			var instanceNumber = ResourceServerNameFormatter.GetCloudFileShareNumber(name);
			return GetTransferCredentialName(ResourceServerNameFormatter.GetCloudTenantId(name), instanceNumber);
		}
	}
#pragma warning restore SA1204 // Static elements must appear before instance elements
}
