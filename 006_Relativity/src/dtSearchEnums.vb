''' <summary>
''' Holds the status text and numeric codes used to track dtSearch index jobs. String constants
''' cover how a job ended and which stage a running job is in. Nested enums cover incremental change
''' kinds, job actions, job status, population status and sub-index status.
''' </summary>
Public Class dtSearchEnums

Public Const DTSEARCH_JOBENDSTATUS_CANCELED As String = "Job canceled by user"
    Public Const DTSEARCH_JOBENDSTATUS_NODOCUMENTSINDEXED As String = "No documents indexed"
    Public Const DTSEARCH_JOBENDSTATUS_INDEXED As String = "Indexed"
    Public Const DTSEARCH_JOBENDSTATUS_NODOCSINDEXEDDUETOERRORS As String = "No documents indexed due to errors. Please run Build Index: Full."
Public Const DTSEARCH_JOBENDSTATUS_INDEXEDWITHERRORS As String = "Indexed with errors"
Public Const DTSEARCH_JOBENDSTATUS_MANAGERERROR As String = "Error - Job Failed"
''' <summary>
''' Unlike the short labels around it, this status carries full guidance text for the user; as a
''' Const, its text is compiled into each caller.
''' </summary>
Public Const DTSEARCH_JOBSTATUS_INDEXING_NOWORKERSAVAILABLE As String = "Current operation was suspended because there are no dtSearch worker agents available to complete the operation. To fix this, check the agent servers assigned to the resource pool for this workspace. If there are no dtSearch worker agents on any of the agent servers, you must add at least one worker agent. If the dtSearch worker agents on the agent servers failed due to an error, you must fix the error and restart them."

    Public Const DTSEARCH_JOBSTATUS_CANCELING As String = "Canceling job"
    Public Const DTSEARCH_JOBSTATUS_WAITING As String = "Waiting"
    Public Const DTSEARCH_JOBSTATUS_INITIALIZING As String = "Initializing"
    Public Const DTSEARCH_JOBSTATUS_CREATINGPOPTABLE As String = "Creating population table"
    Public Const DTSEARCH_JOBSTATUS_FIXINGDOCERRORS As String = "Fixing errors"
    Public Const DTSEARCH_JOBSTATUS_INDEXING As String = "Indexing"
    Public Const DTSEARCH_JOBSTATUS_COMPRESSING As String = "Compressing"
    Public Const DTSEARCH_JOBSTATUS_INDEXINGHASERRORS As String = "Indexing; has errors"
    Public Const DTSEARCH_JOBSTATUS_FINALIZING As String = "Finalizing"
    Public Const DTSEARCH_JOBSTATUS_INCREMENTAL_COMPLETED As String = "Incrementally built - obsolete"

    Public Enum IncrementalStatus
        Add = 0
        Remove = 1
        Update = 2
    End Enum

    Public Enum JobActionStatus
        NotStarted = 0
        Setup = 1
        Populating = 2
Compressing = 3
End Enum

    Public Enum JobStatus
        Pending = 0
        InProgress = 1
        ''' <summary>
        ''' Error is bracketed because it is a Visual Basic keyword.
        ''' </summary>
        [Error] = 2
    End Enum

    ''' <summary>
    ''' The values don't follow the declaration order: Populated is 4 and Completed is 1, so compare
    ''' members by name, not by numeric rank. Members 3, 5 and 6 are marked Obsolete, so using them
    ''' draws a compiler warning.
    ''' </summary>
    Public Enum PopulationStatus
        Pending = 0
        Populated = 4
        Completed = 1
        [Error] = 2
        <Obsolete("Populating is no longer part of index building.")> _
        Populating = 6
        <Obsolete("Merging is no longer part of index building.")> _
        ReadyToMerge = 5
        <Obsolete("This used to be LargePending. Should no longer be used.")> _
        DoNotUseThisEnum = 3
    End Enum

''' <summary>
''' Here too Finalizing (6) is declared before Completed (4), and 5 is unused, so the numbers do not
''' follow the listed sequence.
''' </summary>
Public Enum SubIndexStatus
Pending = 0
Indexing = 1
ReadyToCompress = 2
ReadyToCopy = 3
Finalizing = 6
Completed = 4
End Enum
End Class
