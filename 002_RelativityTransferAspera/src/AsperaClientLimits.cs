namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Contains the limits of an Aspera transfer request.
	/// </summary>
	internal class AsperaClientLimits : ClientLimits
	{
		/// <summary>
		/// Document root buffer length.
		/// </summary>
		private const int AsperaDocRootBufferLength = 43;

		/// <summary>
		/// Maximum supported path length.
		/// </summary>
		private const int AsperaMaxSupportedPathLength = 513;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaClientLimits" /> class.
		/// </summary>
		public AsperaClientLimits()
		{
			// 470 equals the 513 maximum minus the 43 document root buffer.
			this.MaxSupportedPathLength = 470;
		}
	}
}
