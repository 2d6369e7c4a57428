' Builds Word inline drawing runs that display either an embedded picture or a chart, and writes
' the bytes of picture and chart parts that those runs point to. The runs hold only a relationship
' ID, so the part-filling methods and the run builders must be given the same ID for the drawing
' to resolve. The picture run reads the shared ShowImage and ImageAspectRatio settings, and both
' run builders take their drawing IDs from NextAvailableID(). Each method rethrows any failure
' wrapped in a new exception carrying its own name, with the original exception as the inner one.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Drawing
Imports System.Drawing
Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Image Insert Methodology"
	''' <summary>
	''' TargetImageFilePath is only read here, where it becomes the picture's non-visual name.
	''' </summary>
	Public Function CreateResponseSummaryImageRun(ByVal TargetImagePartID As String, ByRef TargetImageFilePath As String) As Wordprocessing.Run
		' Create a non-visual picture. Specify non-visual properties, like the name and ID of the picture in the document.

		Dim TargetRun As New Wordprocessing.Run

		Try
			' When ShowImage is false the run is still returned, but with no properties and no
			' drawing.
			If ShowImage Then
				Dim TargetDrawing As New Wordprocessing.Drawing

				Dim Rpr As New Wordprocessing.RunProperties
				Dim NoProof As New Wordprocessing.NoProof
				Rpr.Append(NoProof)

				' All wrap distances are zero, so text sits right against the picture's frame.
				Dim Inline As New Drawing.Wordprocessing.Inline() With {.DistanceFromTop = CType(0UI, UInt32Value),
									   .DistanceFromBottom = CType(0UI, UInt32Value),
									   .DistanceFromLeft = CType(0UI, UInt32Value),
									   .DistanceFromRight = CType(0UI, UInt32Value),
									   .AnchorId = "15F7DCBA", .EditId = "60DB8D48"}

				Dim Extent2 As Drawing.Wordprocessing.Extent
				Dim InlineEffectExtent As Drawing.Wordprocessing.EffectExtent

				' Sizes are in EMUs (914400 per inch), so the width of 2705100 is about 2.96
				' inches. For 4x3 the height is 2705100 × 3 / 4 = 2028825, stored one lower. Any
				' ratio other than 4x3 takes the 16x9 values. The effect extent reserves extra
				' space outside the frame for the shadow added below.
				Select Case ImageAspectRatio
					Case AspectRatioEnumeration._4x3
						Extent2 = New Drawing.Wordprocessing.Extent With {.Cx = 2705100, .Cy = 2028824}
						InlineEffectExtent = New Drawing.Wordprocessing.EffectExtent With {.LeftEdge = 57150,
										.TopEdge = 19050, .RightEdge = 57150, .BottomEdge = 86360}
					Case AspectRatioEnumeration._16x9
						Extent2 = New Drawing.Wordprocessing.Extent With {.Cx = 2705100, .Cy = 1571625}
						InlineEffectExtent = New Drawing.Wordprocessing.EffectExtent With {.LeftEdge = 171450,
										.TopEdge = 57150, .RightEdge = 172297, .BottomEdge = 200025}
					Case Else
						Extent2 = New Drawing.Wordprocessing.Extent With {.Cx = 2705100, .Cy = 1571625}
						InlineEffectExtent = New Drawing.Wordprocessing.EffectExtent With {.LeftEdge = 171450,
										.TopEdge = 57150, .RightEdge = 172297, .BottomEdge = 200025}
				End Select

				' Drawing IDs must be unique within the document, which is why they come from
				' NextAvailableID() rather than being fixed.
				Dim DocProperties As New Drawing.Wordprocessing.DocProperties() With {.Id = CType(NextAvailableID(), UInt32Value),
									  .Name = "Slide 1"}

				Dim NonVisualGraphicFrameDrawingProperties2 As New Drawing.Wordprocessing.NonVisualGraphicFrameDrawingProperties()

				' Locks the aspect ratio, so resizing the picture in Word keeps the proportions
				' chosen above.
				Dim GraphicFrameLocks1 As New Drawing.GraphicFrameLocks() With {.NoChangeAspect = True}
				GraphicFrameLocks1.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")

				NonVisualGraphicFrameDrawingProperties2.Append(GraphicFrameLocks1)

				Dim Graphic1 As New Drawing.Graphic()
				Graphic1.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")

				Dim GraphicData2 As New Drawing.GraphicData() With {
				.Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture"}

				Dim Picture2 As New Drawing.Pictures.Picture()
				Picture2.AddNamespaceDeclaration("pic", "http://schemas.openxmlformats.org/drawingml/2006/picture")

				Dim NonVisualPictureProperties1 As New Drawing.Pictures.NonVisualPictureProperties()

				Dim NonVisualDrawingProperties1 As New Drawing.Pictures.NonVisualDrawingProperties() With {
					.Id = 0UI, .Name = TargetImageFilePath}
				Dim NonVisualPictureDrawingProperties1 As New Drawing.Pictures.NonVisualPictureDrawingProperties()

				NonVisualPictureProperties1.Append(NonVisualDrawingProperties1)
				NonVisualPictureProperties1.Append(NonVisualPictureDrawingProperties1)

				Dim BlipFill1 As New Drawing.Pictures.BlipFill()
				' Embed must equal the relationship ID of an image part related to the part that
				' holds this run; otherwise the picture shows as missing.
				Dim Blip As New Drawing.Blip() With {.Embed = TargetImagePartID}

				Dim BlipExtensionList1 As New Drawing.BlipExtensionList()

				' This extension carries a14:useLocalDpi set to false.
				Dim BlipExtension1 As New Drawing.BlipExtension() With {
					.Uri = "{28A0092B-C50C-407E-A947-70E740481C1C}"}

				Dim UseLocalDpi1 As New Office2010.Drawing.UseLocalDpi() With {.Val = False}
				UseLocalDpi1.AddNamespaceDeclaration("a14", "http://schemas.microsoft.com/office/drawing/2010/main")

				BlipExtension1.Append(UseLocalDpi1)

				BlipExtensionList1.Append(BlipExtension1)

				Blip.Append(BlipExtensionList1)

				' Stretch with an empty fill rectangle scales the bitmap to fill the whole shape.
				Dim Stretch1 As New Drawing.Stretch()
				Dim FillRectangle1 As New Drawing.FillRectangle()
				Stretch1.Append(FillRectangle1)

				BlipFill1.Append(Blip)
				BlipFill1.Append(Stretch1)

				Dim ShapeProperties2 As New Drawing.Pictures.ShapeProperties()
				Dim Transform7 As New Drawing.Transform2D()
				Dim Offset7 As New Drawing.Offset() With {.X = 0, .Y = 0}
				Dim Extent4 As Drawing.Extents

				' The picture's own extents are slightly larger than the inline extent. For 4x3
				' they again keep width × 3 / 4: 2790403 × 0.75 ≈ 2092802, stored as 2092801.
				Select Case ImageAspectRatio
					Case AspectRatioEnumeration._4x3
						Extent4 = New Drawing.Extents() With {.Cx = 2790403, .Cy = 2092801}
					Case AspectRatioEnumeration._16x9
						Extent4 = New Drawing.Extents() With {.Cx = 2790403, .Cy = 1621692}
					Case Else
						Extent4 = New Drawing.Extents() With {.Cx = 2790403, .Cy = 1621692}

				End Select

				Transform7.Append(Offset7)
				Transform7.Append(Extent4)

				Dim PresetGeometry5 As New Drawing.PresetGeometry() With {.Preset = Drawing.ShapeTypeValues.Rectangle}
				Dim AdjustValueList4 As New Drawing.AdjustValueList()

				PresetGeometry5.Append(AdjustValueList4)

				Dim EffectList1 As New Drawing.EffectList()
				' Direction 5400000 is in 60000ths of a degree, which is 90 degrees, so the shadow
				' falls straight down. Blur and distance are in EMUs.
				Dim OuterShadow1 As New Drawing.OuterShadow() With {.BlurRadius = 200000, .Distance = 90000,
										 .Direction = 5400000,
										 .Alignment = Drawing.RectangleAlignmentValues.Top, .RotateWithShape = False}

				Dim PresetColor1 As New Drawing.PresetColor() With {.Val = Drawing.PresetColorValues.Black}
				' Alpha is in thousandths of a percent, so 40000 gives a black shadow at 40%
				' opacity.
				Dim Alpha1 As New Drawing.Alpha() With {.Val = 40000}

				PresetColor1.Append(Alpha1)

				OuterShadow1.Append(PresetColor1)

				EffectList1.Append(OuterShadow1)

				ShapeProperties2.Append(Transform7)
				ShapeProperties2.Append(PresetGeometry5)
				ShapeProperties2.Append(EffectList1)

				' The schema fixes the child order as non-visual properties, then blip fill, then
				' shape properties. Changing the order produces a file Word may reject.
				Picture2.Append(NonVisualPictureProperties1)
				Picture2.Append(BlipFill1)
				Picture2.Append(ShapeProperties2)

				GraphicData2.Append(Picture2)

				Graphic1.Append(GraphicData2)
				' The inline children must also follow schema order: extent, effect extent, docPr,
				' frame properties, then graphic.
				Inline.Append(Extent2)
				Inline.Append(InlineEffectExtent)
				Inline.Append(DocProperties)
				Inline.Append(NonVisualGraphicFrameDrawingProperties2)
				Inline.Append(Graphic1)

				TargetDrawing.Append(Inline)

				TargetRun.Append(Rpr)
				TargetRun.Append(TargetDrawing)
			End If
		Catch ex As Exception
			Throw New Exception("CreateResponseSummaryImageRun() ", ex)
		End Try

		Return TargetRun
	End Function
	''' <summary>
	''' Copies an image file's bytes unchanged into an image part. It first checks that the file
	''' decodes as a bitmap.
	''' </summary>
	Private Sub GenerateSlideImagePartContent(ByVal TargetImagePart As ImagePart, ByVal QuestionImageFilePath As String)
		Try
			Dim QuestionImageBytes() As Byte
			Dim QuestionImage As Bitmap

			Using fileStream As System.IO.FileStream = System.IO.File.OpenRead(QuestionImageFilePath)
				' The buffer is sized to the whole file, so the full file is held in memory before
				' anything is written.
				ReDim QuestionImageBytes(CInt(fileStream.Length) - 1)
				fileStream.Read(QuestionImageBytes, 0, QuestionImageBytes.Length)
				' The read above left the stream at its end, so it is rewound before the Bitmap
				' decodes it. A file that is not a valid image throws here, before the part is
				' touched.
				fileStream.Position = 0
				QuestionImage = New System.Drawing.Bitmap(fileStream)
				QuestionImage.Dispose()
			End Using

			' Disposing the writer also closes the part stream, which commits the bytes to the
			' part.
			Using binWriter As New System.IO.BinaryWriter(TargetImagePart.GetStream())
				binWriter.Write(QuestionImageBytes)
				binWriter.Flush()
			End Using

		Catch ex As Exception
			Throw New Exception("GenerateSlideImagePartContent() ", ex)
		End Try
	End Sub
#End Region

#Region "Chart Insert Methodology"
	''' <summary>
	''' Builds a run with an inline frame whose graphic data is only a chart reference; the chart
	''' itself lives in the chart part named by the relationship ID.
	''' </summary>
	Public Function CreateResponseSummaryChartRun(ByVal TargetChartPartRelationshipID As String,
                        ByVal TargetQuestionResponseSummary As QuestionResponseSummary) As Wordprocessing.Run
		Dim TargetRun As New Wordprocessing.Run

		Try
			Dim Rpr As New Wordprocessing.RunProperties
			Dim NoProof As New Wordprocessing.NoProof
			Rpr.Append(NoProof)

			Dim Drawing2 As New Wordprocessing.Drawing
			' The bottom distance of 10 EMUs leaves a tiny gap below the chart. The other sides
			' are zero.
			Dim Inline As New Drawing.Wordprocessing.Inline() With {.DistanceFromTop = CType(0UI, UInt32Value),
						   .DistanceFromBottom = CType(10UI, UInt32Value), .DistanceFromLeft = CType(0UI, UInt32Value),
						   .DistanceFromRight = CType(0UI, UInt32Value), .AnchorId = "61C7E875", .EditId = "4D2DC085"}
			' The frame is 2750000 by 2381250 EMUs, about 3.0 by 2.6 inches. The effect extent is
			' zero because no shadow is drawn.
			Dim Extent1 As New Drawing.Wordprocessing.Extent() With {.Cx = 2750000, .Cy = 2381250}
			Dim EffectExtent1 As New Drawing.Wordprocessing.EffectExtent() With {.LeftEdge = 0, .TopEdge = 0,
						   .RightEdge = 0, .BottomEdge = 0}
			Dim DocProperties1 As New Drawing.Wordprocessing.DocProperties() With {.Id = CType(NextAvailableID(), UInt32Value), .Name = "Chart 2"}
			Dim NonVisualGraphicFrameDrawingProperties1 As New Drawing.Wordprocessing.NonVisualGraphicFrameDrawingProperties()
			Dim Graphic As New Drawing.Graphic()
			Graphic.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
			Dim GraphicData As New Drawing.GraphicData() With {.Uri = "http://schemas.openxmlformats.org/drawingml/2006/chart"}

			' The r namespace must be declared because c:chart stores its relationship in an r:id
			' attribute.
			Dim ChartReference1 As New Drawing.Charts.ChartReference() With {.Id = TargetChartPartRelationshipID}
			ChartReference1.AddNamespaceDeclaration("c", "http://schemas.openxmlformats.org/drawingml/2006/chart")
			ChartReference1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")

			GraphicData.Append(ChartReference1)

			Graphic.Append(GraphicData)

			Inline.Append(Extent1)
			Inline.Append(EffectExtent1)
			Inline.Append(DocProperties1)
			Inline.Append(NonVisualGraphicFrameDrawingProperties1)
			Inline.Append(Graphic)

			Drawing2.Append(Inline)

			TargetRun.Append(Rpr)
			TargetRun.Append(Drawing2)
		Catch ex As Exception
			Throw New Exception("CreateResponseSummaryChartRun() ", ex)
		End Try

		Return TargetRun
	End Function
	''' <summary>
	''' Chooses how to fill the chart part by chart type. The pie case hands the embedded package
	''' relationship ID, the part and the summary to GeneratePieChartPartContent.
	''' </summary>
	Private Sub GenerateChartPartContent(ByVal ChartType As ChartTypeEnumeration, ByVal TargetEmbeddedPackagePartRelationshipID As String,
         ByVal TargetChartPart As ChartPart, ByVal TargetQuestionResponseSummary As QuestionResponseSummary)

		Try
			Select Case ChartType
				Case ChartTypeEnumeration.Pie
					GeneratePieChartPartContent(TargetEmbeddedPackagePartRelationshipID, TargetChartPart, TargetQuestionResponseSummary)
				Case ChartTypeEnumeration.HorizontalBar

				Case ChartTypeEnumeration.VerticalBar

			End Select

		Catch ex As Exception
			' Like the other methods, this adds the method name to the message and keeps the cause
			' as the inner exception.
			Throw New Exception("GenerateChartPartContent() ", ex)
		End Try
	End Sub
#End Region
End Class
