namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents DTO with information about usage and dependencies of specified objects.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	[SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "We don't want to allow for an exception to be constructed without a report")]
	public class DependencyListByObjectIdentifiersRequest
	{
		/// <summary>
		/// Gets or sets list of objects references.
		/// </summary>
		public IEnumerable<RelativityObjectRef> Objects { get; set; }
	}
}
