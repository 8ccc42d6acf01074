namespace Relativity.Transfer
{
	using System.Collections.Generic;

	/// <summary>
	/// Defines the mechanism for CRUD operations on <see cref="TransferPath"/> objects.
	/// </summary>
	internal interface ITransferPathRepository
	{
		/// <summary>
		/// Gets the count.
		/// </summary>
		long Count { get; }

		/// <summary>
		/// Clears the persistence layer with items.
		/// </summary>
		void Clear();

		/// <summary>
		/// Deletes a given path from the persistence layer.
		/// </summary>
		/// <param name="path">
		/// The path to be deleted.
		/// </param>
		void Delete(TransferPath path);

		/// <summary>
		/// Deletes a given job path from the persistence layer.
		/// </summary>
		/// <param name="jobPath">
		/// The job path to be deleted.
		/// </param>
		void Delete(JobTransferPath jobPath);

		/// <summary>
		/// Selects all from the persistence layer.
		/// </summary>
		/// <returns>
		/// Collection of transfer paths.
		/// </returns>
		ICollection<TransferPath> SelectAll();

		/// <summary>
		/// Selects a given path by the supplied key.
		/// </summary>
		/// <param name="path">
		/// The key to be selected.
		/// </param>
		/// <returns>
		/// The selected transfer path.
		/// </returns>
		TransferPath SelectByKey(string path);

		/// <summary>
		/// Upserts (update or inset) a given use-case to the persistence layer.
		/// </summary>
		/// <param name="path">
		/// The path to be upserted.
		/// </param>
		void Upsert(TransferPath path);
	}
}
