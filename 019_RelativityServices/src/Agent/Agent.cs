namespace Relativity.Services.Agent
{
	/// <summary>
	/// An agent as returned by an agent query: its artifact ID, name and agent type.
	/// </summary>
	public class Agent
	{
		public int ArtifactID { get; set; }

		public string Name { get; set; }

		public AgentTypeRef AgentType { get; set; }
	}
}
