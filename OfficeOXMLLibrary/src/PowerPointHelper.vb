' Reads a PowerPoint package with the Open XML SDK and turns it into bindable SectionInfo and
' SlideInfo lists for display. The sections reader walks the section lists stored in the
' presentation's extension list. It resolves each section's slide ids to slide parts through the
' presentation's slide id list and its relationships, and titles each slide from its title
' placeholders. The slides reader ignores sections and puts every slide into one group named "(no
' sections)". Each reader takes either a path, which it opens read-only, or an already open
' document, and returns Nothing when the presentation data it needs is absent.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Presentation
Imports dwg = DocumentFormat.OpenXml.Drawing
Imports pres = DocumentFormat.OpenXml.Presentation
Imports p14 = DocumentFormat.OpenXml.Office2010.PowerPoint
Imports System.Text
Public Class PowerPointHelper
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, ByVal obj As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))

    End Sub

    Public Function GetSectionsInfoFromPowerPointFile(ByVal PowerPointFileFullPathName As String) As BindingList(Of SectionInfo)

        ' Opens the package read-only, and the Using block disposes it as soon as the overload
        ' below has built and returned the list.
        Using PPTXPresentationDocument As PresentationDocument = PresentationDocument.Open(PowerPointFileFullPathName, False)
            Return GetSectionsInfoFromPowerPointFile(PPTXPresentationDocument)
        End Using

    End Function

    ''' <summary>
    ''' Builds one SectionInfo per section in document order, each holding SlideInfo entries for the
    ''' slides that resolve to parts. Returns Nothing when there is no presentation part,
    ''' presentation or extension list, and an empty list when the extension list holds no section
    ''' list.
    ''' </summary>
    Public Function GetSectionsInfoFromPowerPointFile(ByVal TargetPresentationDocument As PresentationDocument) As BindingList(Of SectionInfo)

        Dim SectionOrdinal As Integer

        Dim SourceSectionInfoList As BindingList(Of SectionInfo) = New BindingList(Of SectionInfo)

        If TargetPresentationDocument Is Nothing Then
            Throw New ArgumentNullException("TargetPresentationDocument")
        End If

        If True Then
            Dim CurrentPresentationPart As PresentationPart
            CurrentPresentationPart = TargetPresentationDocument.PresentationPart
            If CurrentPresentationPart IsNot Nothing AndAlso CurrentPresentationPart.Presentation IsNot Nothing Then
                Dim CurrentPresentation As pres.Presentation = CurrentPresentationPart.Presentation
                If CurrentPresentation.PresentationExtensionList IsNot Nothing Then
                    Dim SectionInfo As SectionInfo
                    For Each CurrentPresentationExtension As pres.PresentationExtension In CurrentPresentation.PresentationExtensionList
                        For Each CurrentSectionList As p14.SectionList In CurrentPresentationExtension.Elements(Of p14.SectionList)()
                            'Work with the SectionList struct
                            For Each CurrentSection As p14.Section In CurrentSectionList
                                SectionInfo = New SectionInfo
                                SectionInfo.Name = CurrentSection.Name

                                ' SectionOrdinal is declared outside all the loops, so numbering
                                ' runs 1, 2, 3 across every extension and section list instead of
                                ' restarting in each one.
                                SectionOrdinal += 1
                                SectionInfo.Ordinal = SectionOrdinal
                                SectionInfo.SectionSlideIDList = CurrentSection.SectionSlideIdList

                                If True Then
                                    Dim SlidePart As SlidePart
                                    Dim SlideInfo As SlideInfo
                                    Dim SlideOrdinal As Integer
                                    ' The explicit reset is needed because a Dim inside a loop
                                    ' keeps its value between iterations in VB, so without it
                                    ' slide numbers would carry over from the previous section.
                                    SlideOrdinal = 0
                                    For Each CurrentSectionSlideIDListEntry As OpenXmlElement In CurrentSection.SectionSlideIDList
                                        ' Each child of the section's id list is cast to
                                        ' SectionSlideIdListEntry, so an element of any other type
                                        ' would raise InvalidCastException here.
                                        SlidePart = GetSlidePart(CurrentPresentationPart, CType(CurrentSectionSlideIDListEntry, p14.SectionSlideIdListEntry))
                                        ' Entries that resolve to no slide part are skipped and do
                                        ' not consume an ordinal. For example, ids 256, 999 and
                                        ' 257, where 999 is not in the SlideIdList, give two
                                        ' slides numbered 1 and 2.
                                        If IsNothing(SlidePart) = False Then
                                            SlideInfo = New SlideInfo
                                            SlideInfo.Descriptor = Me.GetSlideTitle(SlidePart)
                                            SlideOrdinal += 1
                                            SlideInfo.Ordinal = SlideOrdinal
                                            SlideInfo.SlidePart = SlidePart
                                            SectionInfo.SlidesInfo.Add(SlideInfo)
                                        End If
                                    Next
                                End If

                                SourceSectionInfoList.Add(SectionInfo)
                            Next
                        Next

                    Next

                    Return SourceSectionInfoList

                End If
            End If
        End If

        ' Reached only when the presentation part, the presentation or its extension list is
        ' missing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Looks for the p:sldId whose id equals the section entry's id and resolves its relationship
    ''' id to the part. Every SlideId is checked, so if several share that id the last one wins.
    ''' Returns Nothing when none matches or the related part is not a SlidePart.
    ''' </summary>
    Private Function GetSlidePart(ByVal TargetPresentationPart As PresentationPart, ByVal TargetSectionSlideIdListEntry As p14.SectionSlideIdListEntry) As SlidePart

        Dim FoundSlidePart As SlidePart = Nothing

        If Not TargetPresentationPart Is Nothing AndAlso TargetPresentationPart.Presentation IsNot Nothing Then
            Dim currentPresentation As pres.Presentation = TargetPresentationPart.Presentation

            ' Verify that the presentation has slides.
            If currentPresentation.SlideIdList IsNot Nothing Then
                For Each SlideId As pres.SlideId In currentPresentation.SlideIdList.Elements(Of pres.SlideId)()
                    'presentationPart:Presentation:SlideIDList:SlideIds
                    If SlideId.Id.ToString = TargetSectionSlideIdListEntry.Id.ToString Then

                        FoundSlidePart = TryCast(TargetPresentationPart.GetPartById(SlideId.RelationshipId), SlidePart)

                    End If
                Next
            End If

        End If

        Return FoundSlidePart

    End Function

    Public Function GetSlidesInfoFromPowerPointFile(ByVal PowerPointFileFullPathName As String) As BindingList(Of SectionInfo)

        Using PPTXPresentationDocument As PresentationDocument = PresentationDocument.Open(PowerPointFileFullPathName, False)
            Return GetSlidesInfoFromPowerPointFile(PPTXPresentationDocument)
        End Using

    End Function

    ''' <summary>
    ''' Returns a list with a single SectionInfo named "(no sections)", holding every slide in
    ''' SlideIdList order and numbered from 1; that SectionInfo's own Ordinal stays 0. Returns
    ''' Nothing when there is no presentation part, presentation or slide id list.
    ''' </summary>
    Public Function GetSlidesInfoFromPowerPointFile(ByVal TargetPresentationDocument As PresentationDocument) As BindingList(Of SectionInfo)

        Dim SlideOrdinal As Integer

        Dim SourceSectionInfoList As BindingList(Of SectionInfo) = New BindingList(Of SectionInfo)

        If TargetPresentationDocument Is Nothing Then
            Throw New ArgumentNullException("TargetPresentationDocument")
        End If

        If True Then
            Dim CurrentPresentationPart As PresentationPart
            CurrentPresentationPart = TargetPresentationDocument.PresentationPart
            If CurrentPresentationPart IsNot Nothing AndAlso CurrentPresentationPart.Presentation IsNot Nothing Then

                Dim CurrentPresentation As pres.Presentation = CurrentPresentationPart.Presentation
                ' Get the list of slides from the presentation part
                If CurrentPresentation.SlideIdList IsNot Nothing Then
                    Dim SlideInfo As SlideInfo
                    Dim SectionInfo As SectionInfo
                    SectionInfo = New SectionInfo
                    SectionInfo.Name = "(no sections)"
                    SlideOrdinal = 0
                    For Each SlideId As pres.SlideId In CurrentPresentation.SlideIdList.Elements(Of pres.SlideId)()
                        ' No entry is skipped here, so each slide's ordinal equals its position in
                        ' the SlideIdList.
                        Dim SPart As SlidePart = TryCast(CurrentPresentationPart.GetPartById(SlideId.RelationshipId), SlidePart)
                        SlideInfo = New SlideInfo
                        SlideInfo.Descriptor = Me.GetSlideTitle(SPart)
                        SlideOrdinal += 1
                        SlideInfo.Ordinal = SlideOrdinal
                        SlideInfo.SlidePart = SPart
                        SectionInfo.SlidesInfo.Add(SlideInfo)
                    Next
                    SourceSectionInfoList.Add(SectionInfo)
                    Return SourceSectionInfoList

                End If
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Concatenates the text runs of every Title or CenteredTitle placeholder shape on the slide,
    ''' putting a line feed between paragraphs. For example, a title with the paragraphs "Q3" and
    ''' "Results" gives "Q3" &amp; vbLf &amp; "Results". Returns an empty string when the part has
    ''' no Slide element or the slide has no title shape.
    ''' </summary>
    Public Shared Function GetSlideTitle(ByVal TargetSlidePart As SlidePart) As String
        If TargetSlidePart Is Nothing Then
            Throw New ArgumentNullException("TargetPresentationDocument")
        End If

        Dim result As String = Nothing

        If TargetSlidePart.Slide IsNot Nothing Then
            ' Descendants also reaches shapes nested inside group shapes, and the query runs only
            ' when the loop below enumerates it.
            Dim SourceData = From SelectedShape In TargetSlidePart.Slide.Descendants(Of pres.Shape)() Where IsTitleShape(SelectedShape) Select SelectedShape

            ' Extract the title text from the shapes.
            Dim sb As StringBuilder = New StringBuilder()

            For Each shp As pres.Shape In SourceData
                ' A slide can have more than one paragraph.
                For Each p As dwg.Paragraph In shp.TextBody.Descendants(Of dwg.Paragraph)()

                    ' Separate this paragraph from the previous one.
                    sb.Append(result)
                    ' Walk through each paragraph to get the child runs.
                    For Each t As dwg.Text In p.Descendants(Of dwg.Text)()
                        sb.Append(t.Text)
                    Next
                    ' result starts as Nothing, so the Append before the first paragraph adds
                    ' nothing. From then on it holds vbLf, so every later paragraph, including one
                    ' in a second title shape, is preceded by a line feed.
                    result = vbLf
                Next
            Next

            Return sb.ToString()
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True only for a placeholder whose type attribute is Title or CenteredTitle. A
    ''' placeholder without a type attribute, or a shape with no placeholder element, gives False.
    ''' </summary>
    Private Shared Function IsTitleShape(ByVal shape As pres.Shape) As Boolean
        ' The shape is a title shape if it is a Title or Centered Title.
        Dim ph As pres.PlaceholderShape = shape.NonVisualShapeProperties.ApplicationNonVisualDrawingProperties.GetFirstChild(Of pres.PlaceholderShape)()
        If ph IsNot Nothing AndAlso ph.Type IsNot Nothing AndAlso ph.Type.HasValue Then
            ' Option Strict requires this explicit conversion from the SDK's enum wrapper to the
            ' enum value.
            Dim ShapeTypeValue As pres.PlaceholderValues = CType(ph.Type, pres.PlaceholderValues)
            If ShapeTypeValue = pres.PlaceholderValues.Title OrElse ShapeTypeValue = pres.PlaceholderValues.CenteredTitle Then
                Return True
            End If
        End If
        Return False
    End Function

End Class
