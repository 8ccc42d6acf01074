Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Namespace Utility
	Public Class Image

		''' <summary>
		''' Writes each input file as one frame of a single TIFF. The first file opens the output
		''' and every later file is appended to it. A failure is reported as
		''' ConvertToMultiPageTiffException with the index of the file.
		''' </summary>
		Public Sub ConvertTIFFsToMultiPage(ByVal inputFiles() As String, ByVal outputFile As String)
			' Stays -1 until the loop starts, so a failure before any file is touched is rethrown
			' unwrapped.
			Dim i As Integer = -1

			Dim info As ImageCodecInfo = Nothing
			Dim encoder As Encoder
			Dim encoderParameters As EncoderParameters

			'get the codec for tiff files
			For Each ice As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
				' The loop does not stop on a match, so if several encoders report the TIFF MIME
				' type, the last one wins.
				If ice.MimeType = "image/tiff" Then
					info = ice
				End If
			Next


			encoder = Encoder.SaveFlag
			Dim enc2 As Encoder = Encoder.Compression
			encoderParameters = New EncoderParameters(2)
			' MultiFrame on the first Save keeps the output open so later pages can be added with
			' SaveAdd.
			encoderParameters.Param(0) = New EncoderParameter(encoder, CLng(EncoderValue.MultiFrame))
			Dim img1 As Bitmap = Nothing

			Try
				For i = 0 To inputFiles.Length - 1
					If i = 0 Then
						'Save the first page
						img1 = CType(GetImage(inputFiles(i)), Bitmap)
						' Compression is chosen per page. CCITT4 applies only to 1 bpp bilevel
						' images and all others use LZW, so one output can mix both.
						If img1.PixelFormat = PixelFormat.Format1bppIndexed Then
							encoderParameters.Param(1) = New EncoderParameter(enc2, CLng(EncoderValue.CompressionCCITT4))
						Else
							encoderParameters.Param(1) = New EncoderParameter(enc2, CLng(EncoderValue.CompressionLZW))
						End If
						img1.Save(outputFile, info, encoderParameters)
					Else
						encoderParameters = New EncoderParameters(2)
						' FrameDimensionPage makes SaveAdd append this image as a new page.
						encoderParameters.Param(0) = New EncoderParameter(encoder, CLng(EncoderValue.FrameDimensionPage))
						'Save the second and subsequent pages
						Using imgn As Bitmap = CType(GetImage(inputFiles(i)), Bitmap)
							If imgn.PixelFormat = PixelFormat.Format1bppIndexed Then
								encoderParameters.Param(1) = New EncoderParameter(enc2, CLng(EncoderValue.CompressionCCITT4))
							Else
								encoderParameters.Param(1) = New EncoderParameter(enc2, CLng(EncoderValue.CompressionLZW))
							End If
							img1.SaveAdd(imgn, encoderParameters)
							imgn.Dispose()
						End Using
					End If

					' On the last page, Flush closes the multi-frame file opened by the first
					' Save. With a single input this runs right after that Save.
					If i = inputFiles.Length - 1 Then
						'Flush and close the file
						encoderParameters.Param(0) = New EncoderParameter(encoder, CLng(EncoderValue.Flush))
						img1.SaveAdd(encoderParameters)
					End If
				Next
				img1.Dispose()
			Catch ex As Exception
				If Not img1 Is Nothing Then img1.Dispose()
				' The index is zero-based but the message is one-based: index 2 of 5 files reads
				' "page 3 of 5".
				If i > -1 Then Throw New ConvertToMultiPageTiffException(i, inputFiles(i), inputFiles.Length, ex) Else Throw
			End Try
		End Sub

		''' <summary>
		''' Each input starts a new PDF page sized to the image's physical size, with the image
		''' scaled to fit and centered.
		''' </summary>
		Public Sub ConvertImagesToMultiPagePdf(ByVal inputFiles() As String, ByVal outputFile As String)
			Dim pdfDoc As New iTextSharp.text.Document
			Dim pdfWriter As pdf.PdfWriter
			Dim img As iTextSharp.text.Image
			Dim xPosition, yPosition As Single
			Dim i As Integer = -1
			Try
				pdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(pdfDoc, New FileStream(outputFile, FileMode.Create))
				pdfDoc.Open()
				For i = 0 To inputFiles.Length - 1
					Using bmp As Bitmap = CType(GetImage(inputFiles(i)), Bitmap)

						'get the height and width of the page of this image
						Dim pageWidth As Single = bmp.Width / bmp.HorizontalResolution * 72
						Dim pageHeight As Single = bmp.Height / bmp.VerticalResolution * 72

						'create the rectangle for the page
						Dim pageRect As New iTextSharp.text.Rectangle(pageWidth, pageHeight)

						'insert the rect into the doc
						pdfDoc.SetPageSize(pageRect)
						' SetPageSize takes effect on the next NewPage, so it must come first.
						pdfDoc.NewPage()

						'get the number of frames in this multi-tiff
						Dim framecount As Integer = bmp.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
						'Create the main content bite
						Dim cb As PdfContentByte = pdfWriter.DirectContent
						If framecount > 1 Then

							For j As Integer = 0 To framecount - 1
								'Add the correct page frame
								bmp.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, j)
								If j > 0 Then pdfDoc.NewPage()


								'Create the image instance for this page
								Dim frame As New MemoryStream()
								bmp.Save(frame, System.Drawing.Imaging.ImageFormat.Bmp)
								img = iTextSharp.text.Image.GetInstance(frame.ToArray())
								img.ScaleToFit(pdfDoc.PageSize.Width, pdfDoc.PageSize.Height)
								'use half of the difference between the document page and the image dim to center on page
								xPosition = (pdfDoc.PageSize.Width - img.ScaledWidth) / 2
								yPosition = (pdfDoc.PageSize.Height - img.ScaledHeight) / 2
								img.SetAbsolutePosition(xPosition, yPosition)

								cb.AddImage(img)
							Next

							bmp.Dispose()
						Else
							'to get the document to open all the pages correctly,
							'you can't re-use an image.
							bmp.Dispose()
							Using fs As New FileStream(inputFiles(i), FileMode.Open)
								img = iTextSharp.text.Image.GetInstance(fs)
								img.ScaleToFit(pdfDoc.PageSize.Width, pdfDoc.PageSize.Height)
								'use half of the difference between the document page and the image dim to center on page
								xPosition = (pdfDoc.PageSize.Width - img.ScaledWidth) / 2
								yPosition = (pdfDoc.PageSize.Height - img.ScaledHeight) / 2
								img.SetAbsolutePosition(xPosition, yPosition)
								cb.AddImage(img)
								fs.Close()
							End Using
						End If
					End Using
				Next
				pdfDoc.Close()
			Catch ex As Exception
				If Not pdfDoc Is Nothing Then
					Try
						' Close errors are swallowed so the original failure is the one reported.
						pdfDoc.Close()
					Catch
					End Try
				End If
				If i = -1 Then
					Throw
				Else
					Throw New ConvertToMultiPagePdfException(i, inputFiles(i), inputFiles.Length, ex)
				End If
			End Try
		End Sub
		''' <summary>
		''' Loads with one retry. A second failure propagates to the caller.
		''' </summary>
		Private Function GetImage(ByVal path As String) As System.Drawing.Image
			Dim img As System.Drawing.Image = Nothing
			Try
				img = Bitmap.FromFile(path)
				GetImage = img
			Catch ex As Exception
				If Not img Is Nothing Then
					img.Dispose()
				End If
				'try this again to see if the image will load this go round
				img = Bitmap.FromFile(path)
				GetImage = img
			End Try
		End Function

		''' <summary>
		''' ImageIndex is the zero-based position in inputFiles of the file that failed.
		''' </summary>
		Public MustInherit Class ImageRollupException
			Inherits Exception
			Protected _pageNo As Integer

			Protected Sub New(ByVal message As String, ByVal innerException As Exception)
				MyBase.New(message, innerException)
			End Sub

			Public ReadOnly Property ImageIndex() As Integer
				Get
					Return _pageNo
				End Get
			End Property
		End Class

		Public Class ConvertToMultiPageTiffException
			Inherits ImageRollupException
			Friend Sub New(ByVal pageNo As Integer, ByVal location As String, ByVal pageCount As Integer, ByVal ex As Exception)
				MyBase.New(String.Format("An error has occurred processing file [{0}] (page {1} of {2})", location, pageNo + 1, pageCount), ex)
				_pageNo = pageNo
			End Sub
		End Class

		Public Class ConvertToMultiPagePdfException
			Inherits ImageRollupException
			Friend Sub New(ByVal pageNo As Integer, ByVal location As String, ByVal pageCount As Integer, ByVal ex As Exception)
				MyBase.New(String.Format("An error has occurred processing file [{0}] (page {1} of {2})", location, pageNo + 1, pageCount), ex)
				_pageNo = pageNo
			End Sub
		End Class

	End Class
End Namespace
