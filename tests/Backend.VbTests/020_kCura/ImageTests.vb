Imports System.Drawing
Imports System.IO

Namespace KCuraTests
	Public Class ImageTests

		' K12: two images become a PDF; a missing input names its position. (Mono's libgdiplus
		' cannot append TIFF frames, so the TIFF half is followed, not run.)
		<Fact>
		Public Sub ImagesBecomePdf()
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
			System.IO.Directory.CreateDirectory(folder)
			Dim inputs As New List(Of String)
			For Each size As Integer In {20, 30}
				Dim file As String = Path.Combine(folder, size & ".png")
				' Blank bitmaps of 20 and 30 pixels, so the two pages differ in size.
				Using bmp As New Bitmap(size, size)
					bmp.Save(file, Imaging.ImageFormat.Png)
				End Using
				inputs.Add(file)
			Next
			Dim image As New kCura.Utility.Image()
			Dim pdf As String = Path.Combine(folder, "out.pdf")
			image.ConvertImagesToMultiPagePdf(inputs.ToArray(), pdf)
			' Only the PDF header and trailer markers are checked, not the page content.
			Assert.StartsWith("%PDF", System.IO.File.ReadAllText(pdf))
			Assert.Contains("%%EOF", System.IO.File.ReadAllText(pdf))
			' The second input does not exist, so ImageIndex 1 is its zero-based position.
			Dim ex = Assert.Throws(Of kCura.Utility.Image.ConvertToMultiPagePdfException)(Sub() image.ConvertImagesToMultiPagePdf({inputs(0), Path.Combine(folder, "none.png")}, pdf & "2"))
			Assert.Equal(1, ex.ImageIndex)
			System.IO.Directory.Delete(folder, True)
		End Sub

		' K12: each page of a multi-page TIFF becomes its own PDF page.
		<Fact>
		Public Sub TiffPagesBecomePdfPages()
			Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
			System.IO.Directory.CreateDirectory(folder)
			Dim tiff As String = Path.Combine(folder, "two.tif")
			WriteGrayTiff(tiff, 2)
			Dim pdf As String = Path.Combine(folder, "out.pdf")
			Dim image As New kCura.Utility.Image()
			image.ConvertImagesToMultiPagePdf({tiff}, pdf)
			' Code page 28591 maps each byte to one character, so the binary PDF survives as text
			' for the regex.
			Dim content As String = System.Text.Encoding.GetEncoding(28591).GetString(System.IO.File.ReadAllBytes(pdf))
			' \b keeps "/Pages" from matching, so only the page objects are counted.
			Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(content, "/Type\s*/Page\b").Count)
			System.IO.Directory.Delete(folder, True)
		End Sub

		' Writes an uncompressed 8 x 8 grey TIFF of the given number of pages at 72 dpi.
		Private Shared Sub WriteGrayTiff(file As String, pages As Integer)
			Const side As Integer = 8, entries As Integer = 11
			' Per page: 2-byte entry count, 11 entries of 12 bytes, 4-byte next offset, an 8-byte
			' rational and 64 pixel bytes: 2+132+4+8+64 = 210.
			Dim pageSize As Integer = 2 + entries * 12 + 4 + 8 + side * side
			Using writer As New BinaryWriter(System.IO.File.Create(file))
				writer.Write(New Byte() {73, 73, 42, 0})
				' The first page directory sits at offset 8, right after the 8-byte header.
				writer.Write(8)
				For page As Integer = 0 To pages - 1
					' Page 1 starts at 8 + 210 = 218.
					Dim start As Integer = 8 + page * pageSize
					' The rational follows the count, the entries and the next offset (start +
					' 138), and the pixels follow 8 bytes later.
					Dim rational As Integer = start + 2 + entries * 12 + 4
					writer.Write(CShort(entries))
					' Each entry is tag, type, count and value. The two entries given rational
					' point at the 72/1 written below.
					For Each tag As Integer() In {({256, 3, side}), ({257, 3, side}), ({258, 3, 8}), ({259, 3, 1}), ({262, 3, 1}), ({273, 4, rational + 8}), ({278, 3, side}), ({279, 4, side * side}), ({282, 5, rational}), ({283, 5, rational}), ({296, 3, 2})}
						writer.Write(CShort(tag(0)))
						writer.Write(CShort(tag(1)))
						writer.Write(1)
						writer.Write(tag(2))
					Next
					' The last page writes 0 as its next offset, which ends the chain; the others
					' point at the next page's start.
					writer.Write(If(page = pages - 1, 0, start + pageSize))
					writer.Write(72)
					writer.Write(1)
					' A zeroed array gives the pixel data.
					writer.Write(New Byte(side * side - 1) {})
				Next
			End Using
		End Sub

	End Class
End Namespace
