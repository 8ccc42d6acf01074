namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a field reference to an object, and a value of that field.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class FieldRefValuePair
	{
		/// <summary>
		/// Gets or sets the value of the field pointed to by the field ref.
		/// </summary>
		/// <remarks>
		/// Possible values include IEnumerable&lt;ChoiceRef&lt;for Single and Multiple Choice Fields&gt;&gt;,
		/// RelativityObjectRef(for Object Fields), decimal(for Decimal fields), UserRef(for User Fields), guid(for Guid fields), string(for Text and long text fields), dates(for Date, DateTime fields), ints(Whole Number, Yes/No fields.).
		/// </remarks>
		[SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Value", Justification = "The Relativity API already exposes the Value property in a public way.")]
		public object Value { get; set; }

		/// <summary>
		/// Gets or sets the ref of the Relativity Field.
		/// </summary>
		public FieldRef Field { get; set; }
	}
}
