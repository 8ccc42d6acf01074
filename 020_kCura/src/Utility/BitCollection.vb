' Packs bits into a byte array, where bit n lives in byte n \ 8 at position n Mod 8, least
' significant first; the shared IsBitSet and SetBit do the addressing and the instance methods
' apply them to the owned array.
Imports System.Text

Namespace Utility
	Public Class BitCollection
		Private _bytes() As Byte
		''' <summary>
		''' The capacity counts bytes, not bits: New BitCollection(4) holds 32 bits.
		''' </summary>
		Public Sub New(ByVal capacity As Int32)
			Dim bytes((capacity - 1)) As Byte
			_bytes = bytes
		End Sub
		Public Sub SetBit(ByVal position As Int32)
			BitCollection.SetBit(_bytes, position, True)
		End Sub
		Public Sub UnsetBit(ByVal position As Int32)
			BitCollection.SetBit(_bytes, position, False)
		End Sub
		Public ReadOnly Property Bytes() As Byte()
			Get
				Return _bytes
			End Get
		End Property
		Public Sub Invert(Optional ByVal maintainInt32Bit As Boolean = False)
			For i As Int32 = 0 To _bytes.Length - 1
				_bytes(i) = Not _bytes(i)
				' With maintainInt32Bit, every fourth inverted byte has its top bit cleared, e.g.
				' i = 3 clears bit 31, keeping the sign bit of each 4-byte group at zero.
				If maintainInt32Bit AndAlso i <> 0 AndAlso (i + 1) Mod 4 = 0 Then
					Me.UnsetBit(((i + 1) * BITSPERBYTE) - 1)
				End If
			Next
		End Sub
		Public Function ToHexString() As String
			Dim a() As String = BitConverter.ToString(_bytes).Split("-"c)
			Dim sb As New StringBuilder
			' Bytes are emitted highest index first, so {&H01,&H02} prints "0x0201".
			For i As Int32 = a.Length - 1 To 0 Step -1
				sb.Append(a(i))
			Next
			Return "0x" & sb.ToString()
		End Function
#Region " Shared Properties "
		Public Shared BITSPERBYTE As Int32 = 8
#End Region
#Region " Shared Methods "
		Public Shared Function IsBitSet(ByVal bytes() As Byte, ByVal bitpos As Int32) As Boolean
			Dim bytepos As Int32 = CType(Math.Floor(bitpos / BITSPERBYTE), Int32)
			Dim pBit As Byte = 1
			Dim shiftVal As Byte = CType((bitpos Mod BITSPERBYTE), Byte)
			pBit <<= (shiftVal And 7)
			Return (bytes(bytepos) And pBit) <> 0
		End Function
		Public Shared Sub SetBit(ByVal bytes() As Byte, ByVal bitpos As Int32, ByVal state As Boolean)
			' Returns early when the bit already has the requested state, so no byte is rewritten.
			If BitCollection.IsBitSet(bytes, bitpos) = state Then Exit Sub
			Dim bytepos As Int32 = CType(Math.Floor(bitpos / BITSPERBYTE), Int32)
			Dim pBit As Byte = 1
			Dim shiftVal As Byte = CType((bitpos Mod BITSPERBYTE), Byte)
			pBit <<= (shiftVal And 7)
			If state Then
				bytes(bytepos) = bytes(bytepos) Or pBit
			Else
				bytes(bytepos) = bytes(bytepos) And Not pBit
			End If
		End Sub
#End Region
	End Class
End Namespace
