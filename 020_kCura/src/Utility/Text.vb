' On first read, AllEncodings builds an array of the text encodings the runtime can supply from a
' fixed list of code page IDs, sorted by display name, and caches it in a shared field. Each ID
' goes through GetEncodingFromCodePageId, which turns a failed lookup into Nothing. Those gaps are
' removed before the list becomes an array and is sorted with EncodingComparer. Later reads return
' the same array instance.
Imports System.Collections.Generic
Imports System.Text

Namespace Utility
	Public Class Text

		''' <summary>
		''' The property returns this field directly without copying, so changing an element of the
		''' returned array changes what every later caller sees.
		''' </summary>
		Private Shared _allEncodings As Encoding()

		''' <summary>
		''' Returns the cached list of all Encodings. If the list is not instantiated, instantiate it.
		''' </summary>
		Public Shared ReadOnly Property AllEncodings() As Encoding()
			Get
				If (_allEncodings Is Nothing) Then
					' An untyped ArrayList lets the Nothing returned for unsupported code pages be
					' added without checks and stripped in one place afterwards.
					Dim tempList As New ArrayList

					' The order of these additions does not matter, because the array is sorted by
					' name afterwards. Which IDs succeed depends on the encodings the runtime has
					' available, so the final count can differ between machines.
					tempList.Add(GetEncodingFromCodePageId(37))
					tempList.Add(GetEncodingFromCodePageId(290))
					tempList.Add(GetEncodingFromCodePageId(300))
					tempList.Add(GetEncodingFromCodePageId(437))
					tempList.Add(GetEncodingFromCodePageId(500))
					tempList.Add(GetEncodingFromCodePageId(708))
					tempList.Add(GetEncodingFromCodePageId(709))
					tempList.Add(GetEncodingFromCodePageId(710))
					tempList.Add(GetEncodingFromCodePageId(711))
					tempList.Add(GetEncodingFromCodePageId(720))
					tempList.Add(GetEncodingFromCodePageId(737))
					tempList.Add(GetEncodingFromCodePageId(775))
					tempList.Add(GetEncodingFromCodePageId(833))
					tempList.Add(GetEncodingFromCodePageId(834))
					tempList.Add(GetEncodingFromCodePageId(835))
					tempList.Add(GetEncodingFromCodePageId(836))
					tempList.Add(GetEncodingFromCodePageId(837))
					tempList.Add(GetEncodingFromCodePageId(850))
					tempList.Add(GetEncodingFromCodePageId(852))
					tempList.Add(GetEncodingFromCodePageId(855))
					tempList.Add(GetEncodingFromCodePageId(857))
					tempList.Add(GetEncodingFromCodePageId(860))
					tempList.Add(GetEncodingFromCodePageId(861))
					tempList.Add(GetEncodingFromCodePageId(862))
					tempList.Add(GetEncodingFromCodePageId(863))
					tempList.Add(GetEncodingFromCodePageId(864))
					tempList.Add(GetEncodingFromCodePageId(865))
					tempList.Add(GetEncodingFromCodePageId(866))
					tempList.Add(GetEncodingFromCodePageId(869))
					tempList.Add(GetEncodingFromCodePageId(870))
					tempList.Add(GetEncodingFromCodePageId(874))
					tempList.Add(GetEncodingFromCodePageId(875))
					tempList.Add(GetEncodingFromCodePageId(932))
					tempList.Add(GetEncodingFromCodePageId(936))
					tempList.Add(GetEncodingFromCodePageId(949))
					tempList.Add(GetEncodingFromCodePageId(950))
					tempList.Add(GetEncodingFromCodePageId(1026))
					tempList.Add(GetEncodingFromCodePageId(1027))
					tempList.Add(GetEncodingFromCodePageId(1200))
					tempList.Add(GetEncodingFromCodePageId(1201))
					tempList.Add(GetEncodingFromCodePageId(1250))
					tempList.Add(GetEncodingFromCodePageId(1251))
					tempList.Add(GetEncodingFromCodePageId(1252))
					tempList.Add(GetEncodingFromCodePageId(1253))
					tempList.Add(GetEncodingFromCodePageId(1254))
					tempList.Add(GetEncodingFromCodePageId(1255))
					tempList.Add(GetEncodingFromCodePageId(1256))
					tempList.Add(GetEncodingFromCodePageId(1257))
					tempList.Add(GetEncodingFromCodePageId(1258))
					tempList.Add(GetEncodingFromCodePageId(1361))
					tempList.Add(GetEncodingFromCodePageId(10000))
					tempList.Add(GetEncodingFromCodePageId(10001))
					tempList.Add(GetEncodingFromCodePageId(10002))
					tempList.Add(GetEncodingFromCodePageId(10003))
					tempList.Add(GetEncodingFromCodePageId(10004))
					tempList.Add(GetEncodingFromCodePageId(10005))
					tempList.Add(GetEncodingFromCodePageId(10006))
					tempList.Add(GetEncodingFromCodePageId(10007))
					tempList.Add(GetEncodingFromCodePageId(10008))
					tempList.Add(GetEncodingFromCodePageId(10010))
					tempList.Add(GetEncodingFromCodePageId(10017))
					tempList.Add(GetEncodingFromCodePageId(10029))
					tempList.Add(GetEncodingFromCodePageId(10079))
					tempList.Add(GetEncodingFromCodePageId(10081))
					tempList.Add(GetEncodingFromCodePageId(10082))
					tempList.Add(GetEncodingFromCodePageId(20105))
					tempList.Add(GetEncodingFromCodePageId(20106))
					tempList.Add(GetEncodingFromCodePageId(20107))
					tempList.Add(GetEncodingFromCodePageId(20108))
					tempList.Add(GetEncodingFromCodePageId(20261))
					tempList.Add(GetEncodingFromCodePageId(20269))
					tempList.Add(GetEncodingFromCodePageId(20273))
					tempList.Add(GetEncodingFromCodePageId(20277))
					tempList.Add(GetEncodingFromCodePageId(20278))
					tempList.Add(GetEncodingFromCodePageId(20280))
					tempList.Add(GetEncodingFromCodePageId(20284))
					tempList.Add(GetEncodingFromCodePageId(20285))
					tempList.Add(GetEncodingFromCodePageId(20290))
					tempList.Add(GetEncodingFromCodePageId(20297))
					tempList.Add(GetEncodingFromCodePageId(20420))
					tempList.Add(GetEncodingFromCodePageId(20423))
					tempList.Add(GetEncodingFromCodePageId(20833))
					tempList.Add(GetEncodingFromCodePageId(20838))
					tempList.Add(GetEncodingFromCodePageId(20866))
					tempList.Add(GetEncodingFromCodePageId(20871))
					tempList.Add(GetEncodingFromCodePageId(20880))
					tempList.Add(GetEncodingFromCodePageId(20905))
					tempList.Add(GetEncodingFromCodePageId(21025))
					tempList.Add(GetEncodingFromCodePageId(21027))
					tempList.Add(GetEncodingFromCodePageId(21866))
					tempList.Add(GetEncodingFromCodePageId(28591))
					tempList.Add(GetEncodingFromCodePageId(28592))
					tempList.Add(GetEncodingFromCodePageId(28593))
					tempList.Add(GetEncodingFromCodePageId(28594))
					tempList.Add(GetEncodingFromCodePageId(28595))
					tempList.Add(GetEncodingFromCodePageId(28596))
					tempList.Add(GetEncodingFromCodePageId(28597))
					tempList.Add(GetEncodingFromCodePageId(28598))
					tempList.Add(GetEncodingFromCodePageId(28599))
					tempList.Add(GetEncodingFromCodePageId(29001))
					tempList.Add(GetEncodingFromCodePageId(50000))
					tempList.Add(GetEncodingFromCodePageId(50220))
					tempList.Add(GetEncodingFromCodePageId(50221))
					tempList.Add(GetEncodingFromCodePageId(50222))
					tempList.Add(GetEncodingFromCodePageId(50225))
					tempList.Add(GetEncodingFromCodePageId(50932))
					tempList.Add(GetEncodingFromCodePageId(50949))
					tempList.Add(GetEncodingFromCodePageId(51932))
					tempList.Add(GetEncodingFromCodePageId(51949))
					tempList.Add(GetEncodingFromCodePageId(52936))
					tempList.Add(GetEncodingFromCodePageId(54936))
					tempList.Add(GetEncodingFromCodePageId(57002))
					tempList.Add(GetEncodingFromCodePageId(57003))
					tempList.Add(GetEncodingFromCodePageId(57004))
					tempList.Add(GetEncodingFromCodePageId(57005))
					tempList.Add(GetEncodingFromCodePageId(57006))
					tempList.Add(GetEncodingFromCodePageId(57007))
					tempList.Add(GetEncodingFromCodePageId(57008))
					tempList.Add(GetEncodingFromCodePageId(57009))
					tempList.Add(GetEncodingFromCodePageId(57010))
					tempList.Add(GetEncodingFromCodePageId(57011))
					tempList.Add(GetEncodingFromCodePageId(65000))
					tempList.Add(GetEncodingFromCodePageId(65001))

					' ArrayList.Remove deletes only the first match, so the loop repeats until
					' none are left. This has to happen before sorting, because EncodingComparer
					' reads EncodingName and would throw on a Nothing entry.
					While (tempList.Contains(Nothing))
						tempList.Remove(Nothing)
					End While

					' ToArray with the Encoding type builds a typed array, which is what lets the
					' DirectCast to Encoding() succeed.
					_allEncodings = DirectCast(tempList.ToArray(GetType(Encoding)), Encoding())
					' The two-argument String.Compare uses the current culture, so the order of
					' names can differ between cultures. The sort runs once and the cached order
					' is kept.
					System.Array.Sort(_allEncodings, New EncodingComparer)
				End If

				Return _allEncodings
			End Get
		End Property

		''' <summary>
		''' Orders encodings by display name. Anything other than an Encoding throws
		''' InvalidCastException, and Nothing throws when EncodingName is read.
		''' </summary>
		Public Class EncodingComparer
			Implements IComparer

			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				Return [String].Compare(DirectCast(x, Encoding).EncodingName, DirectCast(y, Encoding).EncodingName)
			End Function
		End Class

		''' <summary>
		''' Any exception from Encoding.GetEncoding, such as for an ID the runtime does not support,
		''' is swallowed and Nothing is returned, so callers must expect Nothing.
		''' </summary>
		Public Shared Function GetEncodingFromCodePageId(ByVal codePageID As Integer) As Encoding
			Try
				Return Encoding.GetEncoding(codePageID)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

	End Class
End Namespace
