namespace Relativity.Services.StaticObject
{
	/// <summary>
	/// How the progress number of a workspace upgrade queue item is read.
	/// </summary>
	public enum WorkspaceUpgradeQueueProgressType
	{
		None,
		Percentage,
		Count
	}
}
