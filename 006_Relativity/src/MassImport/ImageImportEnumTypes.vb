#If EnumsOnly = "" Then
Namespace MassImport
#End If
	Public Enum RepositoryConnectionType

		Web = 0
		Direct = 1
	End Enum

	''' <summary>
	''' Separate from ImportOverwriteType, though the numbers 0, 1 and 2 line up with Append,
	''' Overlay and AppendOverlay there.
	''' </summary>
	Public Enum OverwriteType

		Append = 0
		Overlay = 1
		''' <summary>
		''' Both is the plain value 2, not Append Or Overlay combined, since Append Or Overlay gives
		''' 1.
		''' </summary>
		Both = 2

	End Enum

	Public Enum LoadFileFormat

		Csv = 0
		Dat = 1
		Custom = 2
		Html = 3

	End Enum

	''' <summary>
	''' Overlay behaviors are used to determine how to overlay values on supported multi-value fields and objects (e.g. SingleObject fields).
	''' </summary>
	Public Enum OverlayBehavior
		'**NOTE** Do not change these mappings, these values are persisted to the database.
		''' <summary> 
		''' Merges the arrays of multi-values, other values are overwritten.
		''' </summary>
		UseRelativityDefaults = 0
		''' <summary>
		''' Matches the arrays of multi-values of the object in Relativty with the incoming object and appends unmatched lines.
		''' </summary>
		MergeAll = 1
		''' <summary>
		''' Overwrites existing arrays of multi-values of the object in Relativty with the incoming object.
		''' </summary>
		ReplaceAll = 2
	End Enum


	''' <summary>
	'''     The source of an image associated with a non-linked file.
	''' </summary>
	Public Enum ImagesToExportType
		'**NOTE** Do not change these mappings, these values are persisted to the database.
		''' <summary>
		'''     Loosely associated to a document. These are reference images for non-linked files, like charts or chronologies.
		''' </summary>
		[Original] = 0

		''' <summary>
		'''     Left in production by the Production aka Placeholder Images. External images right for non-linked files native redactions.
		''' </summary>
		Produced = 1

		''' <summary>
		'''     Exports both the production set and the placeholder or external set.
		''' </summary>
		Both = 2
	End Enum

	''' <summary>
	''' Defines the type of multi-page tiff production export.
	''' </summary>
	Public Enum ImageFileExportType

		''' <summary>
		''' SinglePage is zero, so it is the default when none is set.
		''' </summary>
		SinglePage = 0
		MultiPageTiff = 1
		PDF = 2

	End Enum

	''' <summary>
	''' Defines the formats available to load images.
	''' </summary>
	Public Enum ImageLoadFileFormatType
		''' <summary>
		''' Opticon is zero, so it is the default when none is set.
		''' </summary>
		Opticon = 0
		Ipro = 1
		IproFullText = 2
	End Enum
#If EnumsOnly = "" Then

End Namespace

#End If
