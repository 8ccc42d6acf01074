namespace Relativity.Transfer
{
	/// <summary>
	/// Represents one instance setting read from the server.
	/// </summary>
	public sealed class InstanceSetting
	{
		public int ArtifactId { get; set; }

		public string Description { get; set; }

		public string InitialValue { get; set; }

		public string Machine { get; set; }

		public string Name { get; set; }

		public string Section { get; set; }

		public string Value { get; set; }
	}
}
