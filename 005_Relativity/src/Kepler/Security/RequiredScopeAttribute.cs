/*
 * Method attribute that lists the scopes a call requires. The constructor rejects a null array, an
 * empty array and any blank entry before storing the array.
 */
using System;
using System.Linq;

namespace Relativity.Kepler.Security
{
	[AttributeUsage(AttributeTargets.Method)]
	public class RequiredScopeAttribute : Attribute
	{
		public string[] RequiredScopes { get; private set; }

		public RequiredScopeAttribute(params string[] scopes)
		{
			if (scopes == null)
			{
				throw new ArgumentNullException(nameof(scopes));
			}

			if (scopes.Length == 0)
			{
				throw new ArgumentException("At least one scope must be specified", nameof(scopes));
			}

			// Passing string.IsNullOrWhiteSpace as the predicate rejects null, "" and "  " alike.
			// For example, ("read", " ") throws.
			if (scopes.Any(string.IsNullOrWhiteSpace))
			{
				throw new ArgumentException("Scopes cannot be null, empty string, or whitespace");
			}

			this.RequiredScopes = scopes;
		}


	}
}
