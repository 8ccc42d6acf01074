Imports kCura.Crypto
Imports kCura.Data.RowFilter
Imports kCura.Utility

' Runs part 020's jobs on the arguments:
'   kCuraExample.exe <text> <key> <password> <client-ip> <allow-list> <csv-file> <column> <value> [<folder> [<max-entries>]]
' The allow-list holds one trusted pattern per ";"-separated entry (address, CIDR, [a-b] range, wildcard).
' A folder: its emptiness and entries (at most max-entries, 100 by default) and its drive's space.
Module Program
	''' <summary>
	''' Returns 1 for fewer than eight arguments or on a DriveSpaceException, and 0 otherwise. The
	''' folder steps run only when a ninth argument is given.
	''' </summary>
	Function Main(args As String()) As Integer
		If args.Length < 8 Then
			Console.WriteLine("usage: kCuraExample.exe <text> <key> <password> <client-ip> <allow-list> <csv-file> <column> <value> [<folder> [<max-entries>]]")
			Return 1
		End If

		' The cipher is decrypted with the same key, which prints the input text again.
		Dim cipher As String = TripleDESEncryptor.Encrypt(args(0), args(1))
		Console.WriteLine("encrypted: " & cipher)
		Console.WriteLine("decrypted: " & TripleDESEncryptor.Decrypt(cipher, args(1)))

		' The salt uses a bcrypt cost factor of 10.
		Dim salt As String = Password.BCryptGenerateSalt(10)
		Dim hash As String = Password.BCryptEncrypt(args(2), salt)
		Console.WriteLine("password hash: " & hash)
		' Hashing the password again with the stored hash as the salt gives the same hash when the
		' password matches, so this prints True.
		Console.WriteLine("password checks: " & (Password.BCryptEncrypt(args(2), hash) = hash))

		' The ";" separators become newlines before the list is passed to the helper.
		Dim trusted As Boolean = New kCura.Utility.TrustedIPHelper().IsClientIPAddressTrusted(args(4).Replace(";", Environment.NewLine), True, args(3))
		Console.WriteLine("address " & args(3) & " trusted: " & trusted)

		Dim table As System.Data.DataTable
		' The Using block closes the file as soon as the table is built.
		Using input As New FileStream(args(5), FileMode.Open, FileAccess.Read)
			table = kCura.Utility.DataTable.CsvToDataTable(input)
		End Using
		Console.WriteLine("CSV table: " & table.Columns.Count & " columns, " & table.Rows.Count & " rows")
		Console.Write("back to CSV:" & Environment.NewLine & kCura.Utility.DataTable.ToCsv(table, True))

		Dim condition As New Condition()
		condition.Add(New DataColumn(args(6)))
		condition.Add(New [Operator](OperatorEnum.Equals))
		condition.Add(New LiteralValue(args(7)))
		' The column, the Equals operator and the literal are added in that order. The filter is
		' printed after "WHERE" exactly as Generate returns it.
		Console.WriteLine("WHERE" & New SQLFilterGenerator().Generate(condition, False))
		If args.Length < 9 Then Return 0

		Dim folder As String = args(8)
		Console.WriteLine("folder " & folder & ": valid " & Directory.Instance.IsValid(folder) & ", empty " & Directory.Instance.IsEmpty(folder))
		' The maximum number of entries defaults to 100. A tenth argument that is not a whole
		' number throws from Integer.Parse.
		Dim entries As DirectoryElements = Directory.Instance.GetFilesAndDirectories(folder, If(args.Length > 9, Integer.Parse(args(9)), 100))
		Console.WriteLine("entries: " & entries.Result.ToString() & ", files: " & String.Join(", ", entries.Files) & "; folders: " & String.Join(", ", entries.Directories))
		Try
			Dim space As New DriveSpace(folder)
			Console.WriteLine("drive space: available " & space.UserFreeSpace & ", free " & space.TotalFreeSpace & ", total " & space.TotalSpace & " bytes")
			For Each row As String() In space.ToReport()
				Console.WriteLine("  " & row(0) & ": " & row(1))
			Next
		Catch ex As DriveSpaceException
			Console.WriteLine("drive space: " & ex.Message)
			Return 1
		End Try
		Return 0
	End Function
End Module
