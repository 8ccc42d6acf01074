Imports System.IO
Imports kCura.Utility

Namespace KCuraTests
	' Sets process-wide settings (the config settings, the connection string, the system time): runs alone.
	<Collection("Environment")>
	Public Class UtilityTests

		' K4: a table with commas, quotes and line breaks goes to CSV and back unchanged.
		<Fact>
		Public Sub CsvRoundTripKeepsQuotedCells()
			Dim table As New System.Data.DataTable()
			table.Columns.Add("Name")
			table.Columns.Add("Note")
			table.Rows.Add("Smith, J", "said ""hi""")
			table.Rows.Add("Lee", "two" & Environment.NewLine & "lines")
			Dim csv As String = kCura.Utility.DataTable.ToCsv(table, True)
			Dim back As System.Data.DataTable = kCura.Utility.DataTable.CsvToDataTable(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(csv)))
			Assert.Equal(2, back.Rows.Count)
			For i As Integer = 0 To 1
				Assert.Equal(table.Rows(i).ItemArray, back.Rows(i).ItemArray)
			Next
		End Sub

		<Fact>
		Public Sub AuditXmlAndJdbcText()
			Dim values As New Hashtable From {{"a", "1 < 2"}}
			Assert.Equal("<auditElement><field><a>1 &lt; 2</a></field></auditElement>", XmlHelper.GenerateAuditElement("field", values))
			Assert.Equal("value", XmlHelper.LoadUntrustedString("<r>value</r>").DocumentElement.InnerText)
			Assert.Equal("jdbc:sqlserver://db01:1433;databaseName=EDDS;user=u;password=p", JdbcHelper.ConvertFromSqlClientConnectionString("Data Source=db01,1433;Initial Catalog=EDDS;User ID=u;Password=p"))
		End Sub

		' K4: scrubbing drops references to characters XML forbids and keeps the carriage return.
		<Fact>
		Public Sub ScrubKeepsTheCarriageReturn()
			Assert.Equal("a&#13;&#10;b", XmlHelper.ScrubInvalidXmlStrings("a&#4;&#13;&#10;b&#x1F;"))
		End Sub

		' K4: the invariant comparer finds a key whatever its case, also in a hashed set.
		<Fact>
		Public Sub InvariantComparerFindsAnyCase()
			Dim names As New HashSet(Of String)({"Custodian"}, New Strings.InvariantStringComparer())
			Assert.Contains("CUSTODIAN", names)
		End Sub

		' K5: chunks written by the uploader add up to the whole file, and read back by the downloader.
		<Fact>
		Public Sub ChunkedCopyKeepsEveryByte()
			' The uploader joins with "\", so the folder is given that way too (with or without MONO_IOMAP).
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
			System.IO.Directory.CreateDirectory(folder)
			Dim uploader As New kCura.Utility.File.Uploader()
			uploader.BeginFill(New Byte() {1, 2, 3}, folder & "\", 0, "f")
			uploader.FileFill(New Byte() {4, 5}, folder, 0, "f")
			Dim target As String = folder & "\f"
			Assert.Equal(New Byte() {1, 2, 3, 4, 5}, System.IO.File.ReadAllBytes(target))
			Assert.Equal(New Byte() {3, 4}, New kCura.Utility.File.Downloader().GetChunk(target, 2, 2))
			Assert.Equal("11966AB9C099F8FABEFAC54C08D5BE2BD8C903AF", kCura.Utility.File.Instance.GenerateHashForFile(target))
			Using appended As FileStream = kCura.Utility.File.Instance.Create(target, True)
				appended.WriteByte(6)
			End Using
			Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6}, System.IO.File.ReadAllBytes(target))
			System.IO.File.Delete(target)
			System.IO.Directory.Delete(folder, True)
		End Sub

		' K5: a folder's entries through kernel32's find calls (the stand-in under Mono), a folder that is not there,
		' and the space of the folder's drive, which a path that is not there cannot give.
		<Fact>
		Public Sub FolderEntriesAndDriveSpace()
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
			System.IO.Directory.CreateDirectory(folder)
			Dim folders As kCura.Utility.Directory = kCura.Utility.Directory.Instance
			Assert.True(folders.IsEmpty(folder))
			System.IO.Directory.CreateDirectory(Path.Combine(folder, "sub"))
			System.IO.File.WriteAllText(Path.Combine(folder, "a.txt"), "a")
			Assert.False(folders.IsEmpty(folder))
			Dim entries As DirectoryElements = folders.GetFilesAndDirectories(folder, 2)
			Assert.Equal(DirectoryElements.Results.Valid, entries.Result)
			Assert.Equal({"a.txt"}, entries.Files.ToArray())
			Assert.Equal({"sub"}, entries.Directories.ToArray())
			Assert.Equal(DirectoryElements.Results.TooManyFilesAndFolders, folders.GetFilesAndDirectories(folder, 1).Result)
			Assert.Equal(DirectoryElements.Results.Invalid, folders.GetFilesAndDirectories(Path.Combine(folder, "none"), 2).Result)

			Dim space As New DriveSpace(folder, 0)
			Assert.InRange(space.UserFreeSpace, 1, space.TotalFreeSpace)
			Assert.InRange(space.TotalFreeSpace, space.UserFreeSpace, space.TotalSpace)
			Assert.Throws(Of DriveSpaceException)(Function() New DriveSpace(Path.Combine(folder, "none"), 0))
			System.IO.Directory.Delete(folder, True)
		End Sub

		' K6: a cached value is built once and built again after it expires.
		<Fact>
		Public Sub CacheValueExpires()
			Dim builds As Integer = 0
			Dim factory As Func(Of String, Object, Threading.CancellationToken, Object) = Function(k, d, t)
																						   builds += 1
																						   Return builds
																					   End Function
			Dim getValue As Func(Of Object) = Function() LazyMemoryCache.Instance.GetOrAdd("k020", Nothing, factory, Nothing, TimeSpan.FromSeconds(2), LazyMemoryCache.ExpirationType.Absolute, TimeSpan.FromSeconds(5))
			Assert.Equal(1, getValue())
			Assert.Equal(1, getValue())
			Threading.Thread.Sleep(2500)
			Assert.Equal(2, getValue())
		End Sub

		' K7: an overridden clock holds until it is cleared.
		<Fact>
		Public Sub SystemTimeOverride()
			Dim fixedTime As New System.DateTime(2020, 1, 2)
			SystemTime.Instance.OverrideTime(fixedTime)
			Assert.Equal(fixedTime, SystemTime.Instance.UtcNow())
			SystemTime.Instance.OverrideTime(Nothing)
			Assert.NotEqual(fixedTime, SystemTime.Instance.Now())
		End Sub

		' K7: ClearAll empties every key's timings, so the next report counts from zero.
		<Fact>
		Public Sub TimekeeperClearAllEmptiesTheTimings()
			kCura.Utility.Config.ConfigSettings("LogAllEvents") = "True"
			Dim keeper As New Timekeeper()
			kCura.Utility.Config.ConfigSettings("LogAllEvents") = "False"
			keeper.MarkStart("load")
			keeper.MarkEnd("load")
			keeper.ClearAll()
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) & Path.DirectorySeparatorChar
			System.IO.Directory.CreateDirectory(folder)
			keeper.GenerateCsvReportItemsAsRows("", folder)
			Assert.Equal("""load"",""0"",""0""", System.IO.File.ReadAllLines(System.IO.Directory.GetFiles(folder)(0))(1))
			System.IO.Directory.Delete(folder, True)
		End Sub

		' K7: the report by columns has its header on the first line and the counts on the next.
		<Fact>
		Public Sub TimekeeperColumnsReportHasOneLineEach()
			kCura.Utility.Config.ConfigSettings("LogAllEvents") = "True"
			Dim keeper As New Timekeeper()
			kCura.Utility.Config.ConfigSettings("LogAllEvents") = "False"
			keeper.MarkStart("load")
			keeper.MarkEnd("load")
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) & Path.DirectorySeparatorChar
			System.IO.Directory.CreateDirectory(folder)
			keeper.GenerateCsvReportItemsAsColumns("", folder)
			Dim lines As String() = System.IO.File.ReadAllLines(System.IO.Directory.GetFiles(folder)(0))
			Assert.Equal("""load call count"",""load runtime"",", lines(0))
			Assert.StartsWith("""1"",", lines(1))
			System.IO.Directory.Delete(folder, True)
		End Sub

		' K8: the data layer's settings are read through the config manager; a value that is no
		' number, or none, gives the default.
		<Fact>
		Public Sub DataLayerSettings()
			kCura.Data.RowDataGateway.Config.MockConfigurationValue("NumberOfTriesOnDeadlock", "7")
			kCura.Data.RowDataGateway.Config.MockConfigurationValue("NumberOfTriesOnTimeout", "seven")
			Assert.Equal(7, kCura.Data.RowDataGateway.Config.NumberOfTriesOnDeadlock)
			Assert.Equal(5, kCura.Data.RowDataGateway.Config.NumberOfTriesOnTimeout)
			Assert.Equal(3, kCura.Data.RowDataGateway.Config.NumberOfTriesOnAzureSqlTransientError)
		End Sub

		' K10: the data layer's connection string gets this machine as workstation and no persisted
		' security info; with none set or configured, asking for it is refused.
		<Fact>
		Public Sub DataLayerConnectionString()
			kCura.Data.RowDataGateway.Config.SetConnectionString("Data Source=s;Initial Catalog=d;workstation id=localhost;persist security info=True")
			Dim result As New System.Data.SqlClient.SqlConnectionStringBuilder(kCura.Data.RowDataGateway.Config.ConnectionString)
			Assert.Equal(Environment.MachineName, result.WorkstationID)
			Assert.False(result.PersistSecurityInfo)
			kCura.Data.RowDataGateway.Config.SetConnectionString("")
			Assert.Throws(Of kCura.Config.ConfigurationException)(Function() kCura.Data.RowDataGateway.Config.ConnectionString)
		End Sub

		' K10: each connection string keeps the text it was made with.
		<Fact>
		Public Sub ConnectionStringsKeepTheirOwnText()
			Dim first As New kCura.Data.RowDataGateway.ConnectionString("Data Source=first;Initial Catalog=d")
			Dim second As New kCura.Data.RowDataGateway.ConnectionString("Data Source=second;Initial Catalog=d")
			Assert.Equal("first", New System.Data.SqlClient.SqlConnectionStringBuilder(first.BuildConnectionString()).DataSource)
		End Sub

	End Class
End Namespace
