namespace Relativity.Services
{
	using System;

	/// <summary>
	/// A condition of the older query API; ConditionExtensions.ToQueryString turns a tree of
	/// them into the text a Query carries.
	/// </summary>
	public abstract class Condition
	{
	}

	/// <summary>
	/// A condition on one field, named by Field, else by ArtifactID, else by Guid.
	/// </summary>
	public abstract class FieldCondition : Condition
	{
		public string Field { get; set; }

		public int? ArtifactID { get; set; }

		public Guid? Guid { get; set; }

		/// <summary>
		/// The field as the conditions name it in messages: Field, else ArtifactID, else Guid.
		/// </summary>
		public string Identifier => !string.IsNullOrWhiteSpace(this.Field) ? this.Field : this.ArtifactID?.ToString() ?? this.Guid?.ToString() ?? string.Empty;
	}

	public enum CompositeConditionEnum
	{
		And,
		Or
	}

	/// <summary>
	/// Two conditions joined by And or Or.
	/// </summary>
	public class CompositeCondition : Condition
	{
		public Condition Condition1 { get; set; }

		public CompositeConditionEnum Operator { get; set; }

		public Condition Condition2 { get; set; }
	}

	/// <summary>
	/// The negation of Condition1.
	/// </summary>
	public class NotCondition : Condition
	{
		public Condition Condition1 { get; set; }
	}

	/// <summary>
	/// The artifacts returned by the view ViewID.
	/// </summary>
	public class ViewCondition : Condition
	{
		public int ViewID { get; set; }
	}
}
