using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Choice as returned by the service. Field, Color and RelativityApplications use richer types
	/// than ChoiceRequest, and no conversion to a request is provided, so each value must be mapped
	/// by hand. RelativityApplications is a SecurableList, so entries the caller may not see can be
	/// withheld. ObjectVersionToken is an opaque string that should be passed back unchanged.
	/// </summary>
	public class ChoiceResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the Field of the choice
		/// </summary>
		public DisplayableObjectIdentifier Field { get; set; }

		/// <summary>
		/// Gets or sets the Order of the choice
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the KeyboardShortcut of the choice
		/// </summary>
		public KeyboardShortcutCombination KeyboardShortcut { get; set; }

		/// <summary>
		/// Gets or sets the Color of the choice
		/// </summary>
		public NameIDPair Color { get; set; }

		/// <summary>
		/// Gets or sets the Parent of the choice
		/// </summary>
		public ObjectIdentifier Parent { get; set; }

		/// <summary>
		/// Defines a list of specific Relativity Applications this field is attached to in Relativity
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was created on
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets the user that create the ORM object
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets the user that last modified the ORM object
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was last modified on
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the keywords contained in the ORM object
		/// useful in performing classification on the object
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets the notes string associated with this data
		/// Type
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets the meta details object
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets the actions the users' security grants access to
		/// </summary>
		public List<Shared.Models.Action> Actions { get; set; }

		/// <summary>
		/// Gets the ObjectVersionToken, used to determine Choice ORM base type
		/// </summary>
		public string ObjectVersionToken { get; set; }
	}
}
