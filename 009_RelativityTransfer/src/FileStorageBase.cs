/*
 * Abstract base for storage descriptions. The constructor resets the shared properties to
 * defaults, derived classes set them, and each derived class supplies its own Url.
 */
namespace Relativity.Transfer
{
	public abstract class FileStorageBase
	{
		protected FileStorageBase()
		{
			CloudInstance = false;
			Credential = null;
			Error = null;
			Name = null;
			Number = 0;
			TenantId = null;
		}

		public bool CloudInstance { get; protected set; }

		public abstract string Url { get; }

		public Credential Credential { get; protected set; }

		public string Error { get; protected set; }

		public string Name { get; protected set; }

		public int Number { get; protected set; }

		public string TenantId { get; protected set; }
	}
}
