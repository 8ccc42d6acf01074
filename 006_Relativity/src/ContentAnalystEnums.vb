''' <summary>
''' Groups enumerations for content analytics work: cluster and clustering job states, index build
''' job types, index and set types, population and job states, similar-document modes and document
''' exclusion reasons. Several members carry explicit values with gaps. For example, IndexJobType
''' jumps from IncrementalBuild (1) to ResolveBuildErrors (4), so stored integers must be mapped by
''' value, not by position.
''' </summary>
Public Class ContentAnalystEnums
	Public Enum ClusterStatus
		InProgress
		Completed
	End Enum

	Public Enum ClusteringJobActionStatus
		NotStarted
		Setup
		Clustering
		UpdatingCodes
	End Enum

	Public Enum ClusteringTitleType
		None
		Outline
		Concept
		Outline_Concept
	End Enum

	Public Enum DocumentExclusionReason
		SmartTrain = 1
		ErroredDocRemovedByUser = 2
	End Enum

	Public Enum ExclusionType
		SmartTrain = 1
	End Enum

	Public Enum IndexJobType
		FullBuild
		IncrementalBuild
		ResolveBuildErrors = 4
		BuildSimilarDocuments = 6
		RemoveDocumentsInError = 8
	End Enum

	Public Enum IndexType
		Search
		Category
	End Enum

	Public Enum JobActionStatus
		NotStarted
		Setup
		Populating
		SubmittedSimilarDocsRequest = 4
		UpdatingDocuments
		UpdateNonSimilarDocs = 6
		SwitchFieldtoRelational = 7
		SetupCAAT = 8
	End Enum

	Public Enum JobStatus
		Pending
		InProgress
		[Error]
	End Enum

	Public Enum PopulationStatus
		Pending
		Completed
		[Error]
		Processing
	End Enum

	Public Enum SetType
		Training
		Searchable
		Training_And_Searchable
		Undefined = 99
	End Enum

	Public Enum SimilarDocumentsType
		Detailed
		Quick
	End Enum
End Class
