' Reads a PowerPoint file into an in-memory tree of sections and slides that raise change
' notifications, and renders each slide to a JPG in an import folder. PowerPointDocument copies
' the source file to a temporary .pptx and opens it with the Open XML SDK. It groups slides by the
' presentation's own sections, or by one "#Default" section when there are none. Assigning each
' PowerPointSlide its SlidePart pulls out the slide's paragraphs and strips any leading "[...]"
' marker from the package XML before the temporary copy is closed and rendered. Each
' PowerPointSection sorts itself into a SectionType from its name prefix.
Imports CloudVotePathsLocator
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports DocumentFormat.OpenXml.Packaging

''' <summary>
''' Owns the import folder paths and the section tree built by LoadFromOpenXMLPowerPointFile.
''' </summary>
Public Class PowerPointDocument
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Fields initialize in declaration order, so this value is already set when the two path
    ''' fields below are built from it.
    ''' </summary>
    Public _ImportFolderName As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudVoteImportDirectory)

    Public Property ImportFolderName As String
        Get
            Return _ImportFolderName
        End Get
        Set(ByVal value As String)
            ' Setting the folder also rebuilds both temporary paths, so a later load writes its
            ' copy and images under the new folder.
            _ImportFolderName = value
            OnPropertyChanged("ImportFolderName")

            TempSlideJPGsFolderName = _ImportFolderName & "\ImportedSlides"
            TempPPTXFileName = _ImportFolderName & "\ImportedPresentation.pptx"
        End Set
    End Property

    ''' <summary>
    ''' These derived paths hold the folder's starting value until ImportFolderName is set.
    ''' </summary>
    Dim TempSlideJPGsFolderName As String = _ImportFolderName & "\ImportedSlides"
        Dim TempPPTXFileName As String = _ImportFolderName & "\ImportedPresentation.pptx"
        ''' <summary>
        ''' Renders the temporary .pptx to slide images once the Open XML pass has closed it.
        ''' </summary>
        Dim MyPowerPointApplication As New OfficeAutomationLibrary.PowerPointApplication

        Dim _PowerPointSectionList As New PowerPointSectionList

    Public Property PowerPointSectionList As PowerPointSectionList
        Get
            Return _PowerPointSectionList
        End Get
        Set(value As PowerPointSectionList)
            _PowerPointSectionList = value
            OnPropertyChanged("PowerPointSectionList")
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds PowerPointSectionList from the given file without opening the file itself. Work is
    ''' done on a copy in the import folder, images are rendered from that copy, and the copy is
    ''' then deleted. Any failure is rethrown wrapped with this method's name.
    ''' </summary>
    Public Sub LoadFromOpenXMLPowerPointFile(TargetPowerPointOpenXMLFileFullPathName As String)
        Try
            Dim NewPowerPointSection As PowerPointSection

            ' Sections from an earlier load are dropped first, so repeated loads do not pile up.
            PowerPointSectionList.PowerPointSections.Clear()


            Dim AppFullPath As String = AppDomain.CurrentDomain.BaseDirectory
            ' The bundled background image is copied into the import folder and overwrites any
            ' earlier copy.
            My.Computer.FileSystem.CopyFile(System.IO.Path.Combine(AppFullPath, "Resources/DefaultSlideBackground.jpg"), _ImportFolderName & "\DefaultSlideBackground.jpg", True)

            ' Only the copy is opened for editing, so stripping markers from slide text never
            ' changes the caller's file.
            My.Computer.FileSystem.CopyFile(TargetPowerPointOpenXMLFileFullPathName, TempPPTXFileName, True)

            Using MyPresentationDocument As DocumentFormat.OpenXml.Packaging.PresentationDocument = DocumentFormat.OpenXml.Packaging.PresentationDocument.Open(TempPPTXFileName, True)
                If Not MyPresentationDocument.PresentationPart Is Nothing Then
                    If Not MyPresentationDocument.PresentationPart.Presentation Is Nothing Then

                        ' Pixel sizes handed to every slide: 4:3 gives 1024x768, 16:9 gives
                        ' 1600x900, and 16:10 or any other or missing type keeps 1600x1000.
                        Dim SlideWidth As Long = 1600
                        Dim SlideHeight As Long = 1000
                        If Not MyPresentationDocument.PresentationPart.Presentation.SlideSize.Type Is Nothing Then
                            If Equals(MyPresentationDocument.PresentationPart.Presentation.SlideSize.Type.Value, DocumentFormat.OpenXml.Presentation.SlideSizeValues.Screen4x3) Then
                                SlideWidth = 1024
                                SlideHeight = 768
                            End If
                            If Equals(MyPresentationDocument.PresentationPart.Presentation.SlideSize.Type.Value, DocumentFormat.OpenXml.Presentation.SlideSizeValues.Screen16x9) Then
                                SlideWidth = 1600
                                SlideHeight = 900
                            End If
                            If Equals(MyPresentationDocument.PresentationPart.Presentation.SlideSize.Type.Value, DocumentFormat.OpenXml.Presentation.SlideSizeValues.Screen16x10) Then
                                SlideWidth = 1600
                                SlideHeight = 1000
                            End If
                        End If


                        ' Sections live in the presentation's Office 2010 extension list. A file
                        ' without them skips this block and falls through to the "#Default"
                        ' section below.
                        If Not MyPresentationDocument.PresentationPart.Presentation.PresentationExtensionList Is Nothing Then
                            For Each Item As DocumentFormat.OpenXml.Presentation.PresentationExtension In MyPresentationDocument.PresentationPart.Presentation.PresentationExtensionList
                                For Each SectionLists As DocumentFormat.OpenXml.Office2010.PowerPoint.SectionList In Item.Elements(Of DocumentFormat.OpenXml.Office2010.PowerPoint.SectionList)()
                                    For Each PointerSection As DocumentFormat.OpenXml.Office2010.PowerPoint.Section In SectionLists
                                        NewPowerPointSection = New PowerPointSection

                                        ' Setting the name also runs the section's prefix
                                        ' classification, which fills SectionType and Descriptor.
                                        NewPowerPointSection.PowerPointSectionName = CType(PointerSection.Name, String)

                                        ' Each section entry holds only a slide id. The full slide
                                        ' list is scanned to find its 1-based position and its
                                        ' part.
                                        For Each SlideIdTarget As DocumentFormat.OpenXml.Office2010.PowerPoint.SectionSlideIdListEntry In PointerSection.SectionSlideIdList

                                            ' The position starts again at 0 for each entry, so it
                                            ' counts up to the matching slide.
                                            Dim slideIdPosition As Integer = 0

                                            ' Get the slide ID of the specified slide
                                            For Each slideId As DocumentFormat.OpenXml.Presentation.SlideId In MyPresentationDocument.PresentationPart.Presentation.SlideIdList.Elements(Of DocumentFormat.OpenXml.Presentation.SlideId)()
                                                slideIdPosition += 1

                                                If slideId.Id.Value = SlideIdTarget.Id.Value Then
                                                    ' The slide id's relationship id locates the slide
                                                    ' part. Anything that is not a SlidePart is skipped.
                                                    Dim slidePart As DocumentFormat.OpenXml.Packaging.SlidePart = TryCast(MyPresentationDocument.PresentationPart.GetPartById(slideId.RelationshipId), DocumentFormat.OpenXml.Packaging.SlidePart)

                                                    If IsNothing(slidePart) = False Then
                                                        Dim NewPowerPointSlide As New PowerPointSlide

                                                        NewPowerPointSlide.SlideOrdinalWithinPresentation = slideIdPosition
                                                        ' Assigning the part extracts the slide's texts and
                                                        ' strips their "[...]" markers from the open
                                                        ' document.
                                                        NewPowerPointSlide.SlidePart = slidePart
                                                        ' The image name uses the slide's position in the
                                                        ' whole presentation, not in its section, e.g. the
                                                        ' third slide maps to ...\ImportedSlides\Slide3.JPG.
                                                        NewPowerPointSlide.SlideImageFileName = TempSlideJPGsFolderName & "\Slide" & slideIdPosition & ".JPG"

                                                        NewPowerPointSlide.SlideWidth = SlideWidth
                                                        NewPowerPointSlide.SlideHeight = SlideHeight

                                                        NewPowerPointSection.PowerPointSlides.Add(NewPowerPointSlide)
                                                    End If
                                                End If
                                            Next
                                        Next

                                        ' A section is added even when it has no slides.
                                        PowerPointSectionList.PowerPointSections.Add(NewPowerPointSection)
                                    Next
                                Next
                            Next
                        End If

                        ' When no section was found, every slide goes into one "#Default" section,
                        ' which classifies as Generic.
                        If PowerPointSectionList.PowerPointSections.Count = 0 Then
                            NewPowerPointSection = New PowerPointSection
                            NewPowerPointSection.PowerPointSectionName = "#Default"

                            Dim slideIdPosition As Integer = 0
                            For Each SlideIdTarget As DocumentFormat.OpenXml.Presentation.SlideId In MyPresentationDocument.PresentationPart.Presentation.SlideIdList
                                ' For each slide in turn, the scan counts again from 1 until it
                                ' reaches that slide's own id.
                                slideIdPosition = 0

                                ' Get the slide ID of the specified slide
                                For Each slideId As DocumentFormat.OpenXml.Presentation.SlideId In MyPresentationDocument.PresentationPart.Presentation.SlideIdList.Elements(Of DocumentFormat.OpenXml.Presentation.SlideId)()
                                    slideIdPosition += 1

                                    If slideId.Id.Value = SlideIdTarget.Id.Value Then
                                        Dim slidePart As DocumentFormat.OpenXml.Packaging.SlidePart = TryCast(MyPresentationDocument.PresentationPart.GetPartById(slideId.RelationshipId), DocumentFormat.OpenXml.Packaging.SlidePart)

                                        If IsNothing(slidePart) = False Then
                                            Dim NewPowerPointSlide As New PowerPointSlide

                                            NewPowerPointSlide.SlideOrdinalWithinPresentation = slideIdPosition
                                            NewPowerPointSlide.SlidePart = slidePart

                                            slidePart = NewPowerPointSlide.SlidePart

                                            NewPowerPointSlide.SlideImageFileName = TempSlideJPGsFolderName & "\Slide" & slideIdPosition & ".JPG"

                                            NewPowerPointSlide.SlideWidth = SlideWidth
                                            NewPowerPointSlide.SlideHeight = SlideHeight

                                            NewPowerPointSection.PowerPointSlides.Add(NewPowerPointSlide)
                                        End If
                                    End If
                                Next
                            Next

                            PowerPointSectionList.PowerPointSections.Add(NewPowerPointSection)
                        End If
                    End If
                End If

                ' The document is closed before rendering. Because it was opened editable, the
                ' text edits made through the SlidePart setters are saved into the temporary file
                ' that gets rendered.
                MyPresentationDocument.Close()
            End Using


            Try
                ' The images are written into TempSlideJPGsFolderName, matching the
                ' SlideImageFileName values set above.
                MyPowerPointApplication.CreateImageFilesFromSlides(TempPPTXFileName, TempSlideJPGsFolderName, True)
            Catch ex As Exception
                ' Rendering errors are wrapped so they can be told apart from Open XML errors by
                ' the outer wrapper.
                Throw New Exception("CreateImageFilesFromSlides() ", ex)
            End Try

            ' The temporary .pptx is removed only after rendering succeeds. On failure it stays in
            ' the import folder.
            My.Computer.FileSystem.DeleteFile(TempPPTXFileName)
        Catch ex As Exception
            Throw New Exception("LoadFromOpenXMLPowerPointFile() ", ex)
        End Try
    End Sub

    Public Sub SaveToOpenXMLPowerPointFile(TargetPowerPointOpenXMLFileFullPathName As String)
        Using MyPresentationDocument As DocumentFormat.OpenXml.Packaging.PresentationDocument = DocumentFormat.OpenXml.Packaging.PresentationDocument.Open(TargetPowerPointOpenXMLFileFullPathName, True)
        End Using
    End Sub


End Class


''' <summary>
''' Holds the ordered sections of one loaded presentation in a BindingList, so bound views see items
''' added or removed.
''' </summary>
Public Class PowerPointSectionList
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PowerPointSections As New BindingList(Of PowerPointSection)
    Public Property PowerPointSections As BindingList(Of PowerPointSection)
        Get
            Return _PowerPointSections
        End Get
        Set(value As BindingList(Of PowerPointSection))
            _PowerPointSections = value
            OnPropertyChanged("PowerPointSections")
        End Set
    End Property

    ''' <summary>
    ''' Returns the last section whose SectionType matches, because later matches overwrite earlier
    ''' ones. When none matches it returns a fresh empty section of type Undefined, never Nothing,
    ''' so callers can read its slides without a null check.
    ''' </summary>
    Public Function FindByType(TargetSectionType As PowerPointSection.SectionTypeEnumeration) As PowerPointSection
        Dim FoundPowerPointSection As New PowerPointSection

        For Each SearchedPowerPointSection In PowerPointSections
            If SearchedPowerPointSection.SectionType = TargetSectionType Then
                FoundPowerPointSection = SearchedPowerPointSection
            End If
        Next

        Return FoundPowerPointSection
    End Function


End Class


''' <summary>
''' One named group of slides. Its name decides its SectionType and its Descriptor.
''' </summary>
Public Class PowerPointSection
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Undefined is only the starting value. Any section given a name becomes at least Generic.
    ''' </summary>
    Public Enum SectionTypeEnumeration
        Undefined = 0
        Generic
        BackgroundInactiveSession
        BackgroundDefault
        TeamFilterQuestion
        TriviaQuestionGroup
        TitleSlide
    End Enum
    Private _SectionType As SectionTypeEnumeration = SectionTypeEnumeration.Undefined
    Public Property SectionType As SectionTypeEnumeration
        Get
            Return _SectionType
        End Get
        Set(value As SectionTypeEnumeration)
            _SectionType = value
            OnPropertyChanged("SectionType")
        End Set
    End Property

    Private _PowerPointSectionName As String
    Public Property PowerPointSectionName As String
        Get
            Return _PowerPointSectionName
        End Get
        Set(value As String)
            _PowerPointSectionName = value
            ' Classification runs before the name change is raised, so listeners see SectionType
            ' and Descriptor already updated.
            InitializeSection(_PowerPointSectionName)
            OnPropertyChanged("PowerPointSectionName")
        End Set
    End Property

    Private _Descriptor As String
    Public Property Descriptor As String
        Get
            Return _Descriptor
        End Get
        Set(value As String)
            _Descriptor = value
            OnPropertyChanged("Descriptor")
        End Set
    End Property

    Private _PowerPointSlides As New BindingList(Of PowerPointSlide)
    Public Property PowerPointSlides As BindingList(Of PowerPointSlide)
        Get
            Return _PowerPointSlides
        End Get
        Set(value As BindingList(Of PowerPointSlide))
            _PowerPointSlides = value
            OnPropertyChanged("PowerPointSlides")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Generic with the raw name as Descriptor, then tests prefixes on the trimmed,
    ''' upper-cased name. Later matches override earlier ones. A Nothing name throws at Trim.
    ''' </summary>
    Private Sub InitializeSection(TargetPowerPointSectionName As String)
        SectionType = SectionTypeEnumeration.Generic
        Descriptor = TargetPowerPointSectionName

        ' Upper-casing makes the prefixes case-insensitive, e.g. "  #teams " becomes "#TEAMS".
        TargetPowerPointSectionName = UCase(TargetPowerPointSectionName.Trim)

        ' Left returns the whole string when it is shorter than the count, so "#TEAM" does not
        ' match while "#TEAMS2" does.
        If Left(TargetPowerPointSectionName, 6) = "#TEAMS" Then
            SectionType = SectionTypeEnumeration.TeamFilterQuestion
            Descriptor = "Team Filter Question"
        End If

        If Left(TargetPowerPointSectionName, 10) = "#CATEGORY:" Then
            SectionType = SectionTypeEnumeration.TriviaQuestionGroup
            ' The descriptor is taken from the upper-cased copy after the 10-character prefix and
            ' keeps any space after the colon, e.g. "#Category: history" gives " HISTORY".
            Descriptor = Mid(TargetPowerPointSectionName, 11)
        End If

        If Left(TargetPowerPointSectionName, 6) = "#TITLE" Then
            SectionType = SectionTypeEnumeration.TitleSlide
            Descriptor = "Title Slide"
        End If

        ' Any name starting with "#BACKGROUND", including the inactive-session one, first becomes
        ' the default background.
        If Left(TargetPowerPointSectionName, 11) = "#BACKGROUND" Then
            SectionType = SectionTypeEnumeration.BackgroundDefault
            Descriptor = "Default Background"
        End If

        ' Tested last, so this longer prefix overrides the plain "#BACKGROUND" result above.
        If Left(TargetPowerPointSectionName, 29) = "#BACKGROUND: INACTIVE SESSION" Then
            SectionType = SectionTypeEnumeration.BackgroundInactiveSession
            Descriptor = "Inactive Session Background"
        End If
    End Sub


End Class


''' <summary>
''' One slide with its Open XML part, its extracted texts, its rendered image path and its pixel
''' size.
''' </summary>
Public Class PowerPointSlide
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' A paragraph that starts with text between these brackets, after any leading whitespace, is
    ''' treated as carrying a marker. The marker is kept apart from the display text.
    ''' </summary>
    Public Const CharacterMarkingBeginingOfTextAdorner As String = "["
    Public Const CharacterMarkingEndOfTextAdorner As String = "]"

    Private _TitleText As String
    Public Property TitleText As String
        Get
            Return _TitleText
        End Get
        Set(value As String)
            _TitleText = value
            OnPropertyChanged("TitleText")
        End Set
    End Property

    Private _SlideTexts As BindingList(Of PowerPointSlideText)
    ''' <summary>
    ''' Assigning a non-Nothing list copies its first entry's display text into TitleText, so the
    ''' list must not be empty. Nothing leaves TitleText unchanged.
    ''' </summary>
    Public Property SlideTexts() As BindingList(Of PowerPointSlideText)
        Get
            Return _SlideTexts
        End Get
        Set(value As BindingList(Of PowerPointSlideText))
            _SlideTexts = value
            OnPropertyChanged("SlideTexts")

            If IsNothing(_SlideTexts) = False Then
                TitleText = _SlideTexts(0).DisplayText
            End If
        End Set
    End Property

    Private _SlideImageFileName As String
    Public Property SlideImageFileName As String
        Get
            Return _SlideImageFileName
        End Get
        Set(value As String)
            _SlideImageFileName = value
            OnPropertyChanged("SlideImageFileName")
        End Set
    End Property

    Private _SlidePart As DocumentFormat.OpenXml.Packaging.SlidePart
    ''' <summary>
    ''' Assigning the part extracts its texts and strips markers from its XML at once. Assigning
    ''' Nothing throws ArgumentNullException after the field has already been stored.
    ''' </summary>
    Public Property SlidePart As DocumentFormat.OpenXml.Packaging.SlidePart
        Get
            Return _SlidePart
        End Get
        Set(value As DocumentFormat.OpenXml.Packaging.SlidePart)
            _SlidePart = value
            OnPropertyChanged("SlidePart")

            SlideTexts = GetAllTextInSlide(_SlidePart)
        End Set
    End Property

    Private _SlideOrdinalWithinPresentation As Integer = 0
    Public Property SlideOrdinalWithinPresentation As Integer
        Get
            Return _SlideOrdinalWithinPresentation
        End Get
        Set(value As Integer)
            _SlideOrdinalWithinPresentation = value
            OnPropertyChanged("SlideOrdinalWithinPresentation")
        End Set
    End Property


    ''' <summary>
    ''' Each size setter recomputes the ratio. During a load, width is set before height, so the
    ''' ratio is briefly wrong, e.g. 1600/768 until height 900 makes it 1600/900, about 1.78.
    ''' </summary>
    Private _SlideWidth As Long = 1024
    Public Property SlideWidth As Long
        Get
            Return _SlideWidth
        End Get
        Set(value As Long)
            _SlideWidth = value
            OnPropertyChanged("SlideWidth")

            ' VB's "/" divides in Double, so a zero height gives Infinity rather than an
            ' exception.
            _SlideWidthToHeightFactor = _SlideWidth / _SlideHeight

            OnPropertyChanged("SlideWidthToHeightFactor")
        End Set
    End Property

    Private _SlideHeight As Long = 768
    Public Property SlideHeight As Long
        Get
            Return _SlideHeight
        End Get
        Set(value As Long)
            _SlideHeight = value
            OnPropertyChanged("SlideHeight")

            _SlideWidthToHeightFactor = _SlideWidth / _SlideHeight

            OnPropertyChanged("SlideWidthToHeightFactor")
        End Set
    End Property

    ''' <summary>
    ''' The size fields are declared above, so this starts at 1024/768, about 1.33.
    ''' </summary>
    Private _SlideWidthToHeightFactor As Double = (_SlideWidth / _SlideHeight)
    Public ReadOnly Property SlideWidthToHeightFactor As Double
        Get
            Return _SlideWidthToHeightFactor
        End Get
    End Property

    ''' <summary>
    ''' Returns one entry per non-empty paragraph in document order, each tagged Title, or Nothing
    ''' when the slide has no text. It also rewrites the paragraph's text runs to remove a leading
    ''' marker, which changes the package.
    ''' </summary>
    Public Function GetAllTextInSlide(slidePart As DocumentFormat.OpenXml.Packaging.SlidePart) As BindingList(Of PowerPointSlideText)
        If slidePart Is Nothing Then

            Throw New ArgumentNullException("slidePart")
        End If

        Dim ReturnedSlideTexts As New BindingList(Of PowerPointSlideText)
        Dim OtherText As String = String.Empty

        Dim SlideText As PowerPointSlideText

        ' If the slide exists...
        If slidePart.Slide IsNot Nothing Then
            ' Iterate through all the paragraphs in the slide.


            For Each Paragraph As DocumentFormat.OpenXml.Drawing.Paragraph In slidePart.Slide.Descendants(Of DocumentFormat.OpenXml.Drawing.Paragraph)()
                ' The display text and the marker are both taken from the paragraph's concatenated
                ' run text.
                If Paragraph.InnerText.Length > 0 Then
                    SlideText = New PowerPointSlideText
                    SlideText.TextType = PowerPointSlideText.TextTypeEnumeration.Title
                    SlideText.DisplayText = GetDisplayText(Paragraph.InnerText)
                    SlideText.Adorners = GetAdornerText(Paragraph.InnerText)

                    ReturnedSlideTexts.Add(SlideText)
                End If


                ' The count to remove runs through the closing bracket of the untrimmed text, so
                ' leading whitespace is removed too, e.g. "[AB] Hi" gives 4.
                Dim AdornerCharacterLength As Integer = GetAdornerText(Paragraph.InnerText).Length
                If AdornerCharacterLength > 0 Then
                    AdornerCharacterLength = Paragraph.InnerText.IndexOf(CharacterMarkingEndOfTextAdorner) + 1

                    ' Runs are consumed in order until the count is used up. With runs "[A" and
                    ' "B] Hi", the first becomes "" and leaves 2, and the second becomes " Hi".
                    For Each ParagraphText As DocumentFormat.OpenXml.Drawing.Text In Paragraph.Descendants(Of DocumentFormat.OpenXml.Drawing.Text)
                        If AdornerCharacterLength > 0 Then
                            If ParagraphText.Text.Length < AdornerCharacterLength Then
                                AdornerCharacterLength = AdornerCharacterLength - ParagraphText.Text.Length
                                ParagraphText.Text = ""
                            Else
                                ParagraphText.Text = Mid(ParagraphText.Text, AdornerCharacterLength + 1)
                                AdornerCharacterLength = 0
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' Nothing rather than an empty list means the SlideTexts setter leaves TitleText alone.
        If ReturnedSlideTexts.Count > 0 Then
            Return ReturnedSlideTexts
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Returns the text after the marker, keeping its leading space, e.g. "  [Q1] What?" gives "
    ''' What?". Without a marker the raw text, untrimmed, comes back.
    ''' </summary>
    Private Function GetDisplayText(RawAdornedText As String) As String
        Dim DisplayText As String
        DisplayText = RawAdornedText
        Dim TrimmedText As String
        TrimmedText = RawAdornedText.TrimStart

        If Mid(TrimmedText, 1, 1) = CharacterMarkingBeginingOfTextAdorner Then
            Dim TemporaryAdornerLength As Integer = TrimmedText.IndexOf(CharacterMarkingEndOfTextAdorner) + 1
            ' IndexOf returns -1 when there is no "]", which makes the length 0, so only a bracket
            ' that has a closing bracket counts as a marker.
            If TemporaryAdornerLength > 1 Then
                DisplayText = Mid(TrimmedText, TemporaryAdornerLength + 1)
            End If
        End If

        Return DisplayText
    End Function

    ''' <summary>
    ''' Returns the marker with its brackets, e.g. "[Q1]", or "" when the trimmed text does not
    ''' start with a closed bracket pair.
    ''' </summary>
    Private Function GetAdornerText(RawAdornedText As String) As String
        Dim AdornerText As String = ""
        Dim TrimmedText As String
        TrimmedText = RawAdornedText.TrimStart

        If Mid(TrimmedText, 1, 1) = CharacterMarkingBeginingOfTextAdorner Then
            Dim TemporaryAdornerLength As Integer = TrimmedText.IndexOf(CharacterMarkingEndOfTextAdorner) + 1
            If TemporaryAdornerLength > 1 Then
                AdornerText = Mid(TrimmedText, 1, TemporaryAdornerLength)
            End If
        End If

        Return AdornerText
    End Function
End Class
