/*
 * Carries a query condition as a single string, which is null until set.
 */
namespace Relativity.Services.StaticObject
{
	using System.Diagnostics.CodeAnalysis;

	#region StaticObjectQuery

	/// <exclude/>
	public class StaticObjectQuery
	{
		public string Condition { get; set; }
	}

	#endregion

}
