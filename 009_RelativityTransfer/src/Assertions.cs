using System;
namespace Relativity.Transfer
{
	/// <summary>
	/// Contains helpful assertion methods for implementers.
	/// </summary>
#pragma warning disable SA1649 // File name must match first type name
	internal static class Assertions
#pragma warning restore SA1649 // File name must match first type name
	{
		/// <summary>
		/// Determines whether or not the value is <c>null</c> and throws <see cref="ArgumentNullException"/> if so.
		/// </summary>
		/// <typeparam name="TValue">The type of value to check.</typeparam>
		/// <param name="value">The value to check.</param>
		/// <param name="argumentName">The name of the argument.</param>
		internal static void RequireNonNull<TValue>(TValue value, string argumentName)
			where TValue : class
		{
			// Constrained to reference types so the null check is meaningful for every TValue.
			if (value == null)
			{
				throw new ArgumentNullException(argumentName);
			}
		}
	}
}
