namespace Relativity.Services.View
{
	/// <summary>
	/// A view as read, created and updated through IViewManager.
	/// </summary>
	public class View : ViewRef
	{
		public View()
		{
		}

		public View(int artifactID) : base(artifactID)
		{
		}
	}
}
