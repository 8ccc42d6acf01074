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
				Using bmp As New Bitmap(size, size)
					bmp.Save(file, Imaging.ImageFormat.Png)
				End Using
				inputs.Add(file)
			Next
			Dim image As New kCura.Utility.Image()
			Dim pdf As String = Path.Combine(folder, "out.pdf")
			image.ConvertImagesToMultiPagePdf(inputs.ToArray(), pdf)
			Assert.StartsWith("%PDF", System.IO.File.ReadAllText(pdf))
			Assert.Contains("%%EOF", System.IO.File.ReadAllText(pdf))
			Dim ex = Assert.Throws(Of kCura.Utility.Image.ConvertToMultiPagePdfException)(Sub() image.ConvertImagesToMultiPagePdf({inputs(0), Path.Combine(folder, "none.png")}, pdf & "2"))
			Assert.Equal(1, ex.ImageIndex)
			System.IO.Directory.Delete(folder, True)
		End Sub

	End Class
End Namespace
