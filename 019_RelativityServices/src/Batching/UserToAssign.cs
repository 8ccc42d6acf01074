/*
 * Pairs a user's artifact ID with a full name for assignment.
 */
namespace Relativity.Services.Batching
{
	public class UserToAssign
	{
		public int UserToAssignArtifactID { get; set; }

		public string FullName { get; set; }
	}
}
