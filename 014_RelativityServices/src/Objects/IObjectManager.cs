namespace Relativity.Services.Objects
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Kepler;
	using Relativity.Kepler.Logging;
	using Relativity.Kepler.Services;
	using Relativity.Kepler.Transport;
	using Relativity.Services.DataContracts.DTOs;
	using Relativity.Services.DataContracts.DTOs.Results;
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Objects.DataContracts;

	[ServiceAudience(Audience.Public)]
	[WebService("Object Manager")]
	public interface IObjectManager : IDisposable
	{
		#region Query Methods
		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria. The results are paginated; only the requested number of records are returned.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <returns>
		/// A QueryResult object containing the following information: <br />
		/// - TotalCount - the total number of records matching the query criteria <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of rows, where each row represents one object <br />
		/// The number of records returned in the Objects field depends on the length parameter.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/query")]
		Task<QueryResult> QueryAsync(int workspaceID, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria. The results are paginated; only the requested number of records are returned.
		/// This method is used when user have to export objects with many fields or fields with big values. In this case its better to export by smaller portions than use other method - <see cref="QueryAsync(int, QueryRequest, int, int)"></see> 
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates as records are being retrieved.
		/// </param>
		/// <returns>
		/// A QueryResult object containing the following information: <br />
		/// - TotalCount - the total number of records matching the query criteria <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of rows, where each row represents one object <br />
		/// The number of records returned in the Objects field depends on the length parameter.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/query")]
		Task<QueryResult> QueryAsync(int workspaceID, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria. The results are paginated; only the requested number of records are returned.
		/// This method is used when user have to export objects with many fields or fields with big values. In this case its better to export by smaller portions than use other method - <see cref="QueryAsync(int, QueryRequest, int, int)"></see> 
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while data is being retrieved.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates as records are being retrieved.
		/// </param>
		/// <returns>
		/// A QueryResult object containing the following information: <br />
		/// - TotalCount - the total number of records matching the query criteria <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of rows, where each row represents one object <br />
		/// The number of records returned in the Objects field depends on the length parameter.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/query")]
		Task<QueryResult> QueryAsync(int workspaceID, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);

		#endregion Query Methods

		#region Update Methods
		/// <summary>
		/// Updates an existing object in a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The idnetifier of the workspace containing the object to update.
		/// </param>
		/// <param name="request">
		/// The UpdateRequest object specifying the object to update and
		/// the new field values. You must explicitly specify any field
		/// values you want to keep unchanged during the update, but
		/// you don't have to include the Name field unless you are changing
		/// its value.
		/// </param>
		/// <returns>
		/// An UpdateResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for updating (0 or 1)
		/// - NumberUpdated - the number of records successfully updated (0 or 1)
		/// - Message - a confirmational message if the update succeeded
		/// - EventHandlerStatuses - <see cref="EventHandlerStatus" />
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<UpdateResult> UpdateAsync(int workspaceID, UpdateRequest request);

		/// <summary>
		/// Updates an existing object in a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The idnetifier of the workspace containing the object to update.
		/// </param>
		/// <param name="request">
		/// The UpdateRequest object specifying the object to update and
		/// the new field values. You must explicitly specify any field
		/// values you want to keep unchanged during the update, but
		/// you don't have to include the Name field unless you are changing
		/// its value.
		/// </param>
		/// <param name="operationOptions">
		/// OperationOptions object specifying the options for the current object update.
		/// </param>
		/// <returns>
		/// An UpdateResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for updating (0 or 1)
		/// - NumberUpdated - the number of records successfully updated (0 or 1)
		/// - Message - a confirmational message if the update succeeded
		/// - EventHandlerStatuses - <see cref="EventHandlerStatus" />
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<UpdateResult> UpdateAsync(int workspaceID, UpdateRequest request, UpdateOptions operationOptions);
		#endregion Update Methods

		#region Read Methods
		/// <summary>
		/// Reads a single object in a Relativity workspace and retrieves its field
		/// values.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace from which to read an object.
		/// </param>
		/// <param name="request">
		/// The ReadRequest object specifying the object to read and the fields to
		/// retrieve in the response.
		/// </param>
		/// <returns>
		/// A ReadResult object containing the field values for the requested object.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/read")]
		Task<ReadResult> ReadAsync(int workspaceID, ReadRequest request);

		/// <summary>
		/// Reads a single object in a Relativity workspace and retrieves its field
		/// values.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace from which to read an object.
		/// </param>
		/// <param name="request">
		/// The ReadRequest object specifying the object to read and the fields to
		/// retrieve in the response.
		/// </param>
		/// <param name="operationOptions">
		/// OperationOptions object specifying the options for the current object read.
		/// </param>
		/// <returns>
		/// A ReadResult object containing the field values for the requested object.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/read")]
		Task<ReadResult> ReadAsync(int workspaceID, ReadRequest request, OperationOptions operationOptions);

		/// <summary>
		/// Reads a single object in a Relativity workspace and retrieves its field
		/// values.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace from which to read an object.
		/// </param>
		/// <param name="request">
		/// The ReadRequest object specifying the object to read and the fields to
		/// retrieve in the response.
		/// </param>
		/// <param name="readOptions">
		/// ReadOptions object specifying the options for the current object read.
		/// </param>
		/// <returns>
		/// A ReadResult object containing the field values for the requested object.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/read")]
		Task<ReadResult> ReadAsync(int workspaceID, ReadRequest request, ReadOptions readOptions);
		#endregion Read Methods

		#region Delete Methods
		/// <summary>
		/// Deletes an object from a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the object to delete.
		/// </param>
		/// <param name="request">
		/// The DeleteRequest object specifying the object to delete.
		/// </param>
		/// <returns>
		/// A DeleteResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for deleting
		/// - NumberDeleted - the number of records successfully deleted
		/// - Message - a confirmational message if the delete succeeded
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<DeleteResult> DeleteAsync(int workspaceID, DeleteRequest request);

		/// <summary>
		/// Deletes an object from a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the object to delete.
		/// </param>
		/// <param name="request">
		/// The DeleteRequest object specifying the object to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the object is being deleted.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates while the object is being deleted.
		/// </param>
		/// <returns>
		/// A DeleteResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for deleting
		/// - NumberDeleted - the number of records successfully deleted
		/// - Message - a confirmational message if the delete succeeded
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<DeleteResult> DeleteAsync(int workspaceID, DeleteRequest request, CancellationToken cancel, IProgress<DeleteProcessStateProgress> progress);

		/// <summary>
		/// Deletes an object from a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the object to delete.
		/// </param>
		/// <param name="request">
		/// The DeleteRequest object specifying the object to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the object is being deleted.
		/// </param>
		/// <returns>
		/// A DeleteResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for deleting
		/// - NumberDeleted - the number of records successfully deleted
		/// - Message - a confirmational message if the delete succeeded
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<DeleteResult> DeleteAsync(int workspaceID, DeleteRequest request, CancellationToken cancel);

		/// <summary>
		/// Deletes an object from a Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the object to delete.
		/// </param>
		/// <param name="request">
		/// The DeleteRequest object specifying the object to delete.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates while the object is being deleted.
		/// </param>
		/// <returns>
		/// A DeleteResult object containing the following information:
		/// - NumberProcessed - the number of records submitted for deleting
		/// - NumberDeleted - the number of records successfully deleted
		/// - Message - a confirmational message if the delete succeeded
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<DeleteResult> DeleteAsync(int workspaceID, DeleteRequest request, IProgress<DeleteProcessStateProgress> progress);
		#endregion Delete Methods

		#region Create Methods
		/// <summary>
		/// Creates a new object in a Relativity workspace and sets its field values.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the object.
		/// </param>
		/// <param name="request">
		/// The CreateRequest object specifying the field values for the new object.
		/// </param>
		/// <returns>
		/// A CreateResult object containing the following information:
		/// - Object - the object field values as an ArtifactRef object, including
		/// the ArtifactID value, which is ab ID you can use it to reference this
		/// object in other requests
		/// - EventHandlerStatuses - <see cref="EventHandlerStatus" />
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<CreateResult> CreateAsync(int workspaceID, CreateRequest request);

		/// <summary>
		/// Creates a new object in a Relativity workspace and sets its field values.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the object.
		/// </param>
		/// <param name="request">
		/// The CreateRequest object specifying the field values for the new object.
		/// </param>
		/// <param name="operationOptions">
		/// OperationOptions object specifying the options for the current object create.
		/// </param>
		/// <returns>
		/// A CreateResult object containing the following information:
		/// - Object - the object field values as an ArtifactRef object, including
		/// the ArtifactID value, which is ab ID you can use it to reference this
		/// object in other requests
		/// - EventHandlerStatuses - <see cref="EventHandlerStatus" />
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<CreateResult> CreateAsync(int workspaceID, CreateRequest request, OperationOptions operationOptions);
		#endregion Create Methods
		
		#region QuerySlim Methods

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria, similar to Query but returning a QueryResultSlim object.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <returns>
		/// A QueryResultSlim object containing the following information: <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of RelativityObjectSlim objects
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/queryslim")]
		Task<QueryResultSlim> QuerySlimAsync(int workspaceID, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria, similar to Query but returning a QueryResultSlim object.
		/// This method is used when user have to export objects with many fields or fields with big values. In this case its better to export by smaller portions than use other method - <see cref="QuerySlimAsync(int, QueryRequest, int, int)"></see> 
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates as records are being retrieved.
		/// </param>
		/// <returns>
		/// A QueryResultSlim object containing the following information: <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of RelativityObjectSlim objects
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/queryslim")]
		Task<QueryResultSlim> QuerySlimAsync(int workspaceID, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria, similar to Query but returning a QueryResultSlim object.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <param name="cancel">
		/// The cancellation token that can be used to cancel the operation.
		/// </param>
		/// <returns>
		/// A QueryResultSlim object containing the following information: <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of RelativityObjectSlim objects
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/queryslim")]
		Task<QueryResultSlim> QuerySlimAsync(int workspaceID, QueryRequest request, int start, int length, CancellationToken cancel);

		/// <summary>
		/// Queries for objects in a Relativity workspace that match specific criteria, similar to Query but returning a QueryResultSlim object.
		/// This method is used when user have to export objects with many fields or fields with big values. In this case its better to export by smaller portions than use other method - <see cref="QuerySlimAsync(int, QueryRequest, int, int)"></see> 
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace to query.
		/// </param>
		/// <param name="request">
		/// The QueryRequest object specifying query criteria for the objects to retrieve.
		/// </param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		/// <param name="length">
		/// The number of records to retrieve.
		/// </param>
		/// <param name="progress">
		/// Provides progress updates as records are being retrieved.
		/// </param>
		/// <returns>
		/// A QueryResultSlim object containing the following information: <br />
		/// - QueryResultToken - a token that can be used to retrieve additional records using QuerySubsetAsync <br />
		/// - Objects - an array of RelativityObjectSlim objects.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/queryslim")]
		Task<QueryResultSlim> QuerySlimAsync(int workspaceID, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		#endregion QuerySlim Methods

		#region StreamObject Methods

		/// <summary>
		/// Returns a stream to the contents of a long text field for a given Relativity object.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace that contains the Relativity object containing the long text field.
		/// </param>
		/// <param name="exportObject">
		/// RelativityObjectRef specifying the object containing the long text field and the field on that object to retrieve.
		/// </param>
		/// <param name="longTextField">FieldRef specifying the long text field to retrieve.</param>
		/// <returns></returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/streamlongtext")]
		Task<IKeplerStream> StreamLongTextAsync(int workspaceID, RelativityObjectRef exportObject, FieldRef longTextField);

		#endregion StreamObject Methods
		
		#region Export Methods
		/// <summary>
		/// Initialize new export and returns initial block of the request data. 
		/// Axception throws if context artifactId is invalid or context artifact type doesn't match artifact has been specified in queryRequest, or view doesn't match context artifact type, etc. 
		/// </summary>
		/// <param name="workspaceID">The identifier of the workspace that contains the Relativity object sources to export.</param>
		/// <param name="queryRequest">The QueryRequest specifying the criteria for the object to export.</param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/initializeexport")]
		Task<ExportInitializationResults> InitializeExportAsync(int workspaceID, QueryRequest queryRequest, int start);

		/// <summary>
		/// Initialize new export and returns initial block of the request data. 
		/// Axception throws if context artifactId is invalid or context artifact type doesn't match artifact has been specified in queryRequest, or view doesn't match context artifact type, etc. 
		/// </summary>
		/// <param name="workspaceID">The identifier of the workspace that contains the Relativity object sources to export.</param>
		/// <param name="queryRequest">The QueryRequest specifying the criteria for the object to export.</param>
		/// <param name="requestKey">Request key to be used, if in case 2 or more exports are simultaniously running.
		/// When this parameter is specified - export is initialized with the specified key instead of a generated one.
		/// This is helpful when used in distributed cases.</param>
		/// <param name="start">
		/// The index of the first record to retrieve. For the first record, use 1.
		/// </param>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/initializeexport")]
		Task<ExportInitializationResults> InitializeExportAsync(int workspaceID, QueryRequest queryRequest, Guid requestKey, int start);
		
		/// <summary>
		/// Get new random results from previously initialized Export. BatchSize - is the number of records to retrieve in one call. 
		/// Method takes new block of actual data from export result set each call and shift index on batchSize value. 
		/// Exceptions throw if batchSize less than 0 or greater than: (maximumBatchSize).
		/// </summary>
		/// <param name="workspaceID">The identifier of the workspace that contains the Relativity object sources to export.</param>
		/// <param name="runID">The identifier of the export. This value is the runID in the response from the initialize export call.</param>
		/// <param name="batchSize">The number of records to retrieve in one call (cannot exceed 1000) </param>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/retrievenextresultsblockfromexport")]
		Task<RelativityObjectSlim[]> RetrieveNextResultsBlockFromExportAsync(int workspaceID, Guid runID, int batchSize);

		/// <summary>
		/// Returns a block of results from the Exports table without moving the index number. Use this method to retrieve blocks of data multiple times.  
		/// </summary>
		/// <param name="workspaceID">The identifier of the workspace that contains the Relativity object sources to export.</param>
		/// <param name="runID">The identifier of the export. This value is the runID in the response from the initialize export call.</param>
		/// <param name="resultsBlockSize">The size of the results block returned.</param>
		/// <param name="exportIndexID">The index number of the current block of results in the export.</param>
		/// <returns></returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/retrieveresultsblockfromexport")]
		Task<RelativityObjectSlim[]> RetrieveResultsBlockFromExportAsync(int workspaceID, Guid runID, int resultsBlockSize, int exportIndexID);
		#endregion Export Methods

		#region Mass Delete Methods

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by object identifiers.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassDeleteByObjectIdentifiersRequest object specifying the objects to delete.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByObjectIdentifiersRequest massRequestByObjectIdentifiers);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by object identifiers.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassDeleteByObjectIdentifiersRequest object specifying the objects to delete.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass delete operation is being processed.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByObjectIdentifiersRequest massRequestByObjectIdentifiers, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by object identifiers.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassDeleteByObjectIdentifiersRequest object specifying the objects to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being deleted.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByObjectIdentifiersRequest massRequestByObjectIdentifiers, CancellationToken cancel);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by object identifiers.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassDeleteByObjectIdentifiersRequest object specifying the objects to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being deleted.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass delete operation is being processed.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByObjectIdentifiersRequest massRequestByObjectIdentifiers, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by search criteria.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassDeleteByCriteriaRequest object specifying the objects to delete.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByCriteriaRequest massRequestByCriteria);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by search criteria.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassDeleteByCriteriaRequest object specifying the objects to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being deleted.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the number of
		/// objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByCriteriaRequest massRequestByCriteria, CancellationToken cancel);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by search criteria.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassDeleteByCriteriaRequest object specifying the objects to delete.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass delete operation is being processed.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the
		/// number of objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByCriteriaRequest massRequestByCriteria, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Deletes multiple objects in a single Relativity workspace. Specify objects to delete by search criteria.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassDeleteByCriteriaRequest object specifying the objects to delete.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being deleted.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass delete operation is being processed.
		/// </param>
		/// <returns>
		/// A MassDeleteResult object containing the mass delete results summary, which includes the
		/// number of objects in the request and the number of objects that were actually deleted.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/delete")]
		Task<MassDeleteResult> DeleteAsync(int workspaceID, MassDeleteByCriteriaRequest massRequestByCriteria, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);
		#endregion Mass Delete Methods

		#region Mass Create Methods

		/// <summary>
		/// Creates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the objects.
		/// </param>
		/// <param name="massRequest">
		/// The MassCreateRequest object specifying the objects to create.
		/// </param>
		/// <returns>
		/// A MassCreateResult object containing the mass create results. This object returns
		/// three fields. The NumberCreated field contains the total number of objects
		/// successfully created. The ObjectIdentifiers field is an array of identifers for
		/// objects successfully created. The ObjectCount field contains the total number of
		/// objects in the request.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<MassCreateResult> CreateAsync(int workspaceID, MassCreateRequest massRequest);

		/// <summary>
		/// Creates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the objects.
		/// </param>
		/// <param name="massRequest">
		/// The MassCreateRequest object specifying the objects to create.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being created.
		/// </param>
		/// <returns>
		/// A MassCreateResult object containing the mass create results. This object returns
		/// three fields. The NumberCreated field contains the total number of objects
		/// successfully created. The ObjectIdentifiers field is an array of identifers for
		/// objects successfully created. The ObjectCount field contains the total number of
		/// objects in the request.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<MassCreateResult> CreateAsync(int workspaceID, MassCreateRequest massRequest, CancellationToken cancel);

		/// <summary>
		/// Creates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the objects.
		/// </param>
		/// <param name="massRequest">
		/// The MassCreateRequest object specifying the objects to create.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass create operation is being processed.
		/// </param>
		/// <returns>
		/// A MassCreateResult object containing the mass create results. This object returns
		/// three fields. The NumberCreated field contains the total number of objects
		/// successfully created. The ObjectIdentifiers field is an array of identifers for
		/// objects successfully created. The ObjectCount field contains the total number of
		/// objects in the request.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<MassCreateResult> CreateAsync(int workspaceID, MassCreateRequest massRequest, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Creates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which to create the objects.
		/// </param>
		/// <param name="massRequest">
		/// The MassCreateRequest object specifying the objects to create.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being created.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass create operation is being processed.
		/// </param>
		/// <returns>
		/// A MassCreateResult object containing the mass create results. This object returns
		/// three fields. The NumberCreated field contains the total number of objects
		/// successfully created. The ObjectIdentifiers field is an array of identifers for
		/// objects successfully created. The ObjectCount field contains the total number of
		/// objects in the request.
		/// </returns>
		[HttpPost]
		[Route("~/workspace/{workspaceID:int}/object/create")]
		Task<MassCreateResult> CreateAsync(int workspaceID, MassCreateRequest massRequest, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);
		#endregion

		#region Mass Update Methods

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, MassUpdateOptions options);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, MassUpdateOptions options, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, MassUpdateOptions options, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByObjectIdentifiers">
		/// The MassUpdateByObjectIdentifiersRequest object specifying the objects to update and the new field values.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByObjectIdentifiersRequest massRequestByObjectIdentifiers, MassUpdateOptions options, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, MassUpdateOptions options);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, MassUpdateOptions options, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, MassUpdateOptions options, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestByCriteria">
		/// The MassUpdateByCriteriaRequest object specifying the criteria and the new field values for objects to update.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdateByCriteriaRequest massRequestByCriteria, MassUpdateOptions options, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, MassUpdateOptions options);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, MassUpdateOptions options, CancellationToken cancel);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, MassUpdateOptions options, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);

		/// <summary>
		/// Updates multiple objects in a single Relativity workspace.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to update.
		/// </param>
		/// <param name="massRequestPerObjects">
		/// The MassUpdatePerObjectsRequest object specifying the objects and the field updates per object.
		/// </param>
		/// <param name="options">
		/// The MassUpdateOptions object specifying the update operation options (for example, whether to replace
		/// or append to a multiple-choice field, or whether to run validation logic before updating).
		/// </param>
		/// <param name="cancel">
		/// Provides cancellation while the objects are being updated.
		/// </param>
		/// <param name="progress">
		/// Provides progress information while the mass update operation is being processed.
		/// </param>
		/// <returns>
		/// A MassUpdateResult object containing the mass update results summary, which includes the number of
		/// updated objects, a summary message, the total number of objects in the request, and the identifiers
		/// of the updated objects.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/update")]
		Task<MassUpdateResult> UpdateAsync(int workspaceID, MassUpdatePerObjectsRequest massRequestPerObjects, MassUpdateOptions options, CancellationToken cancel, IProgress<MassOperationsStateProgress> progress);
		#endregion

		#region Stream Methods

		/// <summary>
		/// Updates a long text field from the specified stream of data.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace in which the Relativity object with the long text field resides.
		/// </param>
		/// <param name="updateLongTextFromStreamRequest">
		/// The UpdateLongTextFromStreamRequest specifying the Relativity object source whose long text field will be updated.
		/// </param>
		/// <param name="keplerStream">
		/// Kepler stream specifying the stream of data to use for updating the long text field.
		/// </param>
		/// <returns></returns>
		[Route("~/workspace/{workspaceID:int}/object/updatelongtextfromstream")]
		Task UpdateLongTextFromStreamAsync(int workspaceID, UpdateLongTextFromStreamRequest updateLongTextFromStreamRequest, IKeplerStream keplerStream);
		#endregion Stream Methods

		#region DependencyListByObjectIdentifiersRequest Methods
		/// <summary>
		/// Retrieves a dependency list by object identifiers.
		/// </summary>
		/// <param name="workspaceID">
		/// The identifier of the workspace containing the objects to delete.
		/// </param>
		/// <param name="request">
		/// The DependencyListByObjectIdentifiersRequest object specifying the objects to delete.
		/// </param>
		/// <returns>
		/// A list of Dependency objects containing the dependency list results.
		/// </returns>
		[Route("~/workspace/{workspaceID:int}/object/dependencylist")]
		Task<List<Dependency>> GetDependencyListAsync(int workspaceID, DependencyListByObjectIdentifiersRequest request);
		#endregion DependencyListByObjectIdentifiersRequest methods
	}
}
