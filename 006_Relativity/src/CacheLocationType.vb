' Lists the kinds of location a cache can use: file system or cloud storage.
#If EnumsOnly = "" Then
#End If

Public Enum CacheLocationType

	FileSystem = 0
	CloudStorage = 1
End Enum

#If EnumsOnly = "" Then

#End If
