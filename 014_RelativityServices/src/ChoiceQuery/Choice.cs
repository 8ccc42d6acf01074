namespace Relativity.Services.ChoiceQuery
{
	/// <summary>
	/// This class contains the information specific to Choices.
	/// </summary>
	public class Choice
	{
		/// <summary>
		/// Contains the artifact ID
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Contains the full path information for nested choices
		/// </summary>
		public string FullPath { get; set; }

		/// <summary>
		/// Contains the Choice name
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Contains the choice display order in UI.
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Contains parent artifact id for nested choices
		/// </summary>
		public int? ParentArtifactID { get; set; }
	}
}
