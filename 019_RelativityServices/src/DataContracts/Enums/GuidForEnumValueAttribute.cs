using System;
using Relativity.Services.Field;

namespace Relativity.Services.DataContracts.Enums
{
	/// <summary>
	/// The attribute may only be placed on fields, which is where enum members live.
	/// </summary>
	[AttributeUsage(AttributeTargets.Field)]
	public class GuidForEnumValueAttribute : Attribute
	{
		private Guid _guid;

		public Guid Guid
		{
			get
			{
				return _guid;
			}
		}

		/// <summary>
		/// See <see cref="Relativity.Services.Field.GuidAttribute(string)"/> 
		/// </summary>
		/// <param name="guidStr"></param>
		public GuidForEnumValueAttribute(string guidStr)
		{
			// Throws FormatException when guidStr is not a valid GUID, and ArgumentNullException
			// when it is null.
			_guid = new Guid(guidStr);
		}

		/// <summary>
		/// See <see cref="Relativity.Services.Field.GuidAttribute(Guid)"/>
		/// </summary>
		/// <param name="guid"></param>
		public GuidForEnumValueAttribute(Guid guid)
		{
			_guid = guid;
		}
	}
}
