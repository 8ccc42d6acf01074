''' <summary>
''' Serializable holder for one workspace's settings, filled either property by property through the
''' empty constructor or all at once from a DataRow.
''' </summary>
<Serializable>
Public Class ExtendedCaseInfo
	Public Sub New()
	End Sub

	''' <summary>
	''' Reads each value by column name, so a missing column or a DBNull value throws during
	''' conversion. ResourceGroupArtifactID, DefaultFileLocationName, MasterDBLocation,
	''' RootArtifactID, RootFolderID, dtSearchIndexShare and SQLServerProductVersion are not read
	''' here. They keep their defaults until a caller sets them.
	''' </summary>
	Public Sub New(row As DataRow)
		Me.ArtifactID = CType(row("ArtifactID"), Int32)
		Me.ClientArtifactID = CType(row("ClientArtifactID"), Int32)
		Me.MatterArtifactID = CType(row("MatterArtifactID"), Int32)
		Me.Name = CStr(row("Name"))
		Me.StatusCodeArtifactID = CType(row("StatusCodeArtifactID"), Int32)
		Me.EnableDataGrid = CType(row("EnableDataGrid"), Boolean)
		' A slash is always appended, so a stored "handler" becomes "handler/", and a value that
		' already ends in a slash gets a second one.
		Me.DownloadHandlerApplicationPath = CStr(row("downloadHandlerApplicationPath")) & "/"
		Me.DefaultFileLocationCodeArtifactID = CType(row("DefaultFileLocationCodeArtifactID"), Int32)
		Me.DefaultCacheLocationServerArtifactID = CType(row("DefaultCacheLocationServerArtifactID"), Int32)
		Me.SqlFullTextLcid = CType(row("SqlFullTextLcid"), Int32)
		Me.ServerID = CType(row("ServerID"), Int32)
		Me.Version = CStr(row("Version"))
	End Sub

	Public Property ArtifactID As Int32
	Public Property Name As String
	Public Property ClientArtifactID As Int32
	Public Property MatterArtifactID As Int32
	Public Property ResourceGroupArtifactID As Int32
	Public Property StatusCodeArtifactID As Int32
	Public Property EnableDataGrid As Boolean
	Public Property DownloadHandlerApplicationPath As String
	Public Property DefaultFileLocationCodeArtifactID As Int32
	Public Property DefaultCacheLocationServerArtifactID As Int32
	Public Property DefaultFileLocationName As String
	Public Property SqlFullTextLcid As Int32
	Public Property ServerID As Int32
	Public Property MasterDBLocation As String
	Public Property RootArtifactID As Int32
	Public Property RootFolderID As Int32
	Public Property dtSearchIndexShare As String
	Public Property SQLServerProductVersion As String
	Public Property Version As String

End Class
