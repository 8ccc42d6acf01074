namespace Relativity.Services.Objects.Models
{
	using System;

	/// <summary>
	/// Object dependency model.
	/// </summary>
	public class ObjectDependency
	{
		/// <summary>
		/// Gets the object which will affect the criteria.
		/// </summary>
		public string ObjectTypeName { get; }

		/// <summary>
		/// Gets the action which triggered the object.
		/// </summary>
		public string Action { get; }

		/// <summary>
		/// Gets the number affected by validation criteria.
		/// </summary>
		public int Count { get; }

		/// <summary>
		/// Gets the name of the connection that should be checked for the lock.
		/// </summary>
		public string Connection { get; }

		/// <summary>
		/// Gets a value indicating whether modification is restricted.
		/// </summary>
		public bool IsModificationRestricted => this.Count < 0;

		/// <summary>
		/// Count may be positive or negative but never 0, and a negative count such as -1 marks
		/// modification as restricted. The strings are stored unchecked, so nulls pass. Every
		/// property is fixed here.
		/// </summary>
		public ObjectDependency(string objectTypeName, string action, int count, string connection)
		{
			if (count == 0)
			{
				throw new ArgumentException("Value of count cannot be equal to 0", nameof(count));
			}

			this.ObjectTypeName = objectTypeName;
			this.Action = action;
			this.Count = count;
			this.Connection = connection;
		}
	}
}
