using System.Collections.Generic;

namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Only Unknown is set to zero, so View, Edit and List take 1, 2 and 3 by declaration order;
	/// reordering them changes their values.
	/// </summary>
	public enum PageMode
    {
		Unknown = 0,

		/// <summary>
		/// The layout is in Row and/or Column order.  Do not use, this is used for an internal system layout only.
		/// </summary>
		View,

		/// <summary>
		/// The layout is in Column order.
		/// </summary>
		Edit,

		/// <summary>
		/// The layout is in Row order.
		/// </summary>
		List
	}
}
