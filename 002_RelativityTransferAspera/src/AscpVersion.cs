namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Defines which build of the Aspera engine (ascp) the client runs.
	/// </summary>
	public enum AscpVersion
	{
		/// <summary>
		/// The stable engine.
		/// </summary>
		Stable = 0,

		/// <summary>
		/// The experimental engine.
		/// </summary>
		Experimental = 1,
	}
}
