namespace Relativity.Services.DashboardObject
{
	using System.Collections.Generic;
	using System.Linq;
	using Relativity.Services.Objects.Models;

	/// <summary>
	/// This class is used to determine if deciding if a workspace or object can be deleted and
	/// what objects are linked to the workspace or object.
	/// </summary>
	public class DeleteStatus
	{
		/// <summary>
		/// Gets a value indicating whether the artifact can be deleted.
		/// </summary>
		public bool CanDelete { get; }

		/// <summary>
		/// Gets a value indicating whether the dependencies associated with the artifact can be deleted.
		/// </summary>
		public bool CanDeleteObjectDependencies { get; }

		/// <summary>
		/// Gets a value indicating whether there are objects existing outside the artifact that are linked to the artifacts being deleted.
		/// </summary>
		public bool HasLinkedObjects => this.LinkedObjects != null && this.LinkedObjects.Any();

		/// <summary>
		/// Gets a value indicating whether there are restricted objects existing outside the artifact that are linked to the artifacts being deleted.
		/// </summary>
		public bool HasRestrictedLinkedObjects => this.LinkedObjects != null && this.LinkedObjects.Any(o => o.IsModificationRestricted);
        
		/// <summary>
		/// Gets the collection of objects existing outside the artifact that are linked to the artifacts being deleted.
		/// </summary>
		public IEnumerable<ObjectDependency> LinkedObjects { get; }

		/// <summary>
		/// Initializes a new instance of the <see cref="DeleteStatus"/> class.
		/// </summary>
		/// <param name="canDelete">A value indicating whether the artifact can be deleted.</param>
		/// <param name="canDeleteObjectDependencies">A value indicating whether the dependencies associated with the artifact can be deleted.</param>
		/// <param name="linkedObjects">
		/// The objects existing outside the artifact that are linked to the artifacts being deleted.
		/// </param>
		public DeleteStatus(bool canDelete, bool canDeleteObjectDependencies, IEnumerable<ObjectDependency> linkedObjects)
		{
			// All members are read-only and set only here, so a DeleteStatus cannot change after
			// it is built.
			this.CanDelete = canDelete;
			this.CanDeleteObjectDependencies = canDeleteObjectDependencies;
			// A null LinkedObjects is allowed; HasLinkedObjects and HasRestrictedLinkedObjects
			// then both return false. Both enumerate the sequence on each call, so a lazy sequence
			// is run again every time.
			this.LinkedObjects = linkedObjects;
		}
	}
}
