namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Lists attributes of an implementation for transfer client.
	/// </summary>
	[Flags]
	public enum TransferClientAttributes
	{
		/// <summary>
		/// No other assigned attributes or surprises.
		/// </summary>
		None = 0,

		/// <summary>
		/// The implementation uses file-system (OS) driven transfer, e.g. Windows File-Share client.
		/// </summary>
		FileSystem = 1,

		/// <summary>
		/// The implementation uses Web API driven transfer, e.g. HTTP client.
		/// </summary>
		Http = 2,

		/// <summary>
		/// The low (slow) speed transfer.
		/// </summary>
		Slow = 4,

		/// <summary>
		/// The medium (average) speed transfer.
		/// </summary>
		Medium = 8,

		/// <summary>
		/// The fast speed transfer.
		/// </summary>
		Fast = 16,

		/// <summary>
		/// The hig-speed transfer.
		/// </summary>
		HighSpeed = 32,

		/// <summary>
		/// The client uploads.
		/// </summary>
		Uploader = 64,

		/// <summary>
		/// The client downloads.
		/// </summary>
		Downloader = 128,

		/// <summary>
		/// The client needs the user to log in to the server.
		/// </summary>
		RequireLogin = 256,

		/// <summary>
		/// The client is the one to fall back on.
		/// </summary>
		Default = 512,

		/// <summary>
		/// The client is recommended.
		/// </summary>
		Recommended = 1024
	}
}
