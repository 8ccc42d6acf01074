namespace Relativity.Services.Interfaces.ObjectRules.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Defines the get object rule response definition.
	/// </summary>
	public class ObjectRuleResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the behavior.
		/// </summary>
		public ObjectRuleBehavior Behavior
		{
			// This single response type serves every rule kind. Behavior tells which of the fields
			// below are meaningful; the rest keep their defaults.
			get; set;
		}

		/// <summary>
		/// Gets or sets the field.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Field
		{
			// Field, Layout, Choice and SubListObject are Securable. A Secured entry's Value
			// should not be used when mapping to a request.
			get; set;
		}

		/// <summary>
		/// Gets or sets the layout.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Layout
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the choice.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Choice
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the subList object.
		/// </summary>
		public Securable<SubListObjectIdentifier> SubListObject
		{
			// Uses SubListObjectIdentifier, while SubListButtonVisibilityRuleRequest expects an
			// ObjectTypeIdentifier, so the mapping copies members one by one.
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether add is allowed.
		/// </summary>
		public bool AllowAdd
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether delete is allowed.
		/// </summary>
		public bool AllowDelete
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether rename is allowed.
		/// </summary>
		public bool AllowRename
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the delete button is shown.
		/// </summary>
		public bool ShowDelete
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the add link is shown.
		/// </summary>
		public bool ShowAddLink
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the layout can change.
		/// </summary>
		public bool AllowLayoutChange
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the new button is shown.
		/// </summary>
		public bool ShowNew
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the link button is shown.
		/// </summary>
		public bool ShowLink
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the unlink button is shown.
		/// </summary>
		public bool ShowUnlink
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the mass copy button is shown.
		/// </summary>
		public bool ShowMassCopy
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the mass edit button is shown.
		/// </summary>
		public bool ShowMassEdit
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the mass replace button is shown.
		/// </summary>
		public bool ShowMassReplace
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the mass tally button is shown.
		/// </summary>
		public bool ShowMassTally
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the url.
		/// </summary>
		public string Url
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the application.
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications
		{
			// Only ViewableItems are carried into requests built from this response.
			get; set;
		}

		/// <summary>
		/// Gets or sets the object type.
		/// </summary>
		public ObjectTypeIdentifier ObjectType
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the meta property.
		/// </summary>
		public Meta Meta
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the list of actions for the object rule.
		/// </summary>
		public List<Action> Actions
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the last modified on date.
		/// </summary>
		public DateTime LastModifiedOn
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the last modified by user.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the created on date.
		/// </summary>
		public DateTime CreatedOn
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the created by user.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy
		{
			get; set;
		}
	}
}
