' Holds the settings for a question response summary report and builds the report as a Word
' document with the Open XML SDK. Each property setter stores its value and raises
' PropertyChanged, so bound UI stays in step with the settings. CreateReport makes sure the target
' folder exists, creates the package at that folder and file name, and hands the open document to
' CreateParts. The NextAvailable functions hand out increasing relationship IDs, one counter for
' each relationship owner. The paragraph builders return centered paragraphs for titles,
' questions, and an image with a chart.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports System.ComponentModel
Imports System.IO

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Each setter passes its own property name as a literal, so a renamed property must have its
    ''' string updated too, or bindings will not refresh.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Setters raise PropertyChanged on every assignment, even when the new value equals the old
    ''' one.
    ''' </summary>
    Public Property ReportName As String
        Get
            Return _ReportName
        End Get
        Set(value As String)
            _ReportName = value
            OnPropertyChanged("ReportName")
        End Set
    End Property

    ''' <summary>
    ''' The event fires only when the whole list is replaced; items added to or removed from the
    ''' BindingList raise that list's own ListChanged instead.
    ''' </summary>
    Public Property ReportQuestionResponseSummaries() As BindingList(Of QuestionResponseSummary)
        Get
            Return _ReportQuestionResponseSummaries
        End Get
        Set(ByVal value As BindingList(Of QuestionResponseSummary))
            _ReportQuestionResponseSummaries = value
            OnPropertyChanged("ReportQuestionResponseSummaries")
        End Set
    End Property

    Public Property ReportTextMessageSummary() As TextMessageSummary
        Get
            Return _ReportTextMessageSummary
        End Get
        Set(ByVal value As TextMessageSummary)
            _ReportTextMessageSummary = value
            OnPropertyChanged("ReportTextMessageSummary")
        End Set
    End Property

    Public Property ShowText() As Boolean
        Get
            Return _ShowText
        End Get
        Set(ByVal value As Boolean)
            _ShowText = value
            OnPropertyChanged("ShowText")
        End Set
    End Property

    Public Property ShowImage() As Boolean
        Get
            Return _ShowImage
        End Get
        Set(ByVal value As Boolean)
            _ShowImage = value
            OnPropertyChanged("ShowImage")
        End Set
    End Property

    Public Property ShowRating() As Boolean
        Get
            Return _ShowRating
        End Get
        Set(ByVal value As Boolean)
            _ShowRating = value
            OnPropertyChanged("ShowRating")
        End Set
    End Property

    Public Property ImageAspectRatio As AspectRatioEnumeration
        Get
            Return _ImageAspectRatio
        End Get
        Set(ByVal Value As AspectRatioEnumeration)
            _ImageAspectRatio = Value
            OnPropertyChanged("ImageAspectRatio")
        End Set
    End Property

    Public Property Theme As ThemeEnumeration
        Get
            Return _Theme
        End Get
        Set(ByVal Value As ThemeEnumeration)
            _Theme = Value
            OnPropertyChanged("Theme")
        End Set
    End Property

    Public Property ReportFolderPath As String
        Get
            Return _ReportFolderPath
        End Get
        Set(value As String)
            _ReportFolderPath = value
            OnPropertyChanged("ReportFolderPath")
        End Set
    End Property

    Public Property ReportFileName As String
        Get
            Return _ReportFileName
        End Get
        Set(value As String)
            _ReportFileName = value
            OnPropertyChanged("ReportFileName")
        End Set
    End Property

    ''' <summary>
    ''' Holds the Body of the main document part, so builders can reach the document body through
    ''' this property.
    ''' </summary>
    Public Property MainDocumentPartBody() As Body
        Get
            Return _MainDocumentPartBody
        End Get
        Set(ByVal Value As Body)
            _MainDocumentPartBody = Value
            OnPropertyChanged("MainDocumentPartBody")
        End Set
    End Property

    ''' <summary>
    ''' create an empty word processing document and it's parts
    ''' </summary>
    Public Sub CreateReport()

        ' Any failure, such as an invalid folder path or a locked file, is rethrown as an
        ' Exception whose message names this method, with the original kept as InnerException.
        Try

            'add report folder if it does not exist
            If My.Computer.FileSystem.DirectoryExists(ReportFolderPath) = False Then
                My.Computer.FileSystem.CreateDirectory(ReportFolderPath)
            End If

            ' The full path is built by joining the folder and file name with a backslash, so
            ' ReportFolderPath should not end with one. The Using block disposes the document
            ' after CreateParts returns or throws, which closes the package and writes it to disk.
            Using ReportDocument As WordprocessingDocument = WordprocessingDocument.Create(ReportFolderPath & "\" & ReportFileName, WordprocessingDocumentType.Document)
                CreateParts(ReportDocument)
            End Using

        Catch ex As Exception
            Throw New Exception("CreateReport() ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each counter is incremented before it is formatted, so a counter holding 2 yields "rId3".
    ''' The counters are separate because relationship IDs only need to be unique among the
    ''' relationships of one owning part.
    ''' </summary>
    Private Function NextAvailableWordprocessingDocumentRelationshipID() As String
        _NextAvailableWordprocessingDocumentRelationshipID += 1
        Return "rId" & _NextAvailableWordprocessingDocumentRelationshipID
    End Function

    Private Function NextAvailableMainDocumentPartRelationshipID() As String
        _NextAvailableMainDocumentPartRelationshipID += 1
        Return "rId" & _NextAvailableMainDocumentPartRelationshipID
    End Function

    Private Function NextAvailableEmbeddedPackagePartRelationshipID() As String
        _NextAvailableEmbeddedPackagePartRelationshipID += 1
        Return "rId" & _NextAvailableEmbeddedPackagePartRelationshipID
    End Function

    Private Function NextAvailableCustomXmlPartRelationshipID() As String
        _NextAvailableCustomXmlPartRelationshipID += 1
        Return "rId" & _NextAvailableCustomXmlPartRelationshipID
    End Function

    Private Function NextAvailableGlossaryDocumentPartRelationshipID() As String
        _NextAvailableGlossaryDocumentPartRelationshipID += 1
        Return "rId" & _NextAvailableGlossaryDocumentPartRelationshipID
    End Function

    Private Function NextAvailableChartSpaceRelationshipID() As String
        _NextAvailableChartSpaceRelationshipID += 1
        Return "rId" & _NextAvailableChartSpaceRelationshipID
    End Function

    Private Function NextAvailableGraphicDataRelationshipID() As String
        _NextAvailableGraphicDataRelationshipID += 1
        Return "rId" & _NextAvailableGraphicDataRelationshipID
    End Function

    Private Function NextAvailableBlipFillRelationshipID() As String
        _NextAvailableBlipFillRelationshipID += 1
        Return "rId" & _NextAvailableBlipFillRelationshipID
    End Function

    ''' <summary>
    ''' Unlike the relationship counters, this one returns the bare incremented number converted to
    ''' a string with no "rId" prefix; a counter of 4 yields "5".
    ''' </summary>
    Private Function NextAvailableID() As String
        _NextAvailableID += 1
        Return _NextAvailableID
    End Function

    Private Function ResponseSummaryTitleParagraph(ByVal TargetText As String) As Paragraph
        Dim ReturnValue As New Paragraph
        Try
            ' The color is the Background1 theme color with shade A6 applied. Val supplies a fixed
            ' RGB value alongside the theme reference.
            Dim TitleColor As New Color With {
                .Val = "A6A6A6",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "A6"
            }

            Dim TitleRunProperties As New RunProperties
            TitleRunProperties.Append(TitleColor)

            ' Preserve keeps leading and trailing spaces in TargetText, which XML whitespace
            ' handling would otherwise drop.
            Dim TitleText As New Text With {
                .Space = SpaceProcessingModeValues.Preserve,
                .Text = TargetText
            }

            Dim TitleRun As New Run
            ' RunProperties is appended before the Text, because the schema requires run
            ' properties to be the run's first child.
            TitleRun.Append(TitleRunProperties)
            TitleRun.Append(TitleText)

            Dim TitleJustification As New Justification With {
                .Val = JustificationValues.Center
            }

            Dim TitleParagraphProperties As New ParagraphProperties
            TitleParagraphProperties.Append(TitleJustification)

            ' ParagraphProperties must come before any run in a paragraph, so it is appended
            ' first.
            ReturnValue.Append(TitleParagraphProperties)
            ReturnValue.Append(TitleRun)
        Catch ex As Exception
            ' Errors are wrapped with the method name in the message, matching CreateReport's
            ' pattern, so the chain of InnerExceptions shows the call path.
            Throw New Exception("ResponseSummaryTitleParagraph() ", ex)
        End Try
        Return ReturnValue
    End Function

    Private Function ResponseSummaryQuestionParagraph(ByVal TargetText As String) As Paragraph
        Dim ReturnValue As New Paragraph
        Try
            ' Same layout as the title paragraph, but bold and with a darker shade (80 instead of
            ' A6) of the same theme color.
            Dim SubtitleColor As New Color With {
                .Val = "7F7F7F",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "80"
            }

            Dim SubtitleBold As New Bold

            Dim SubtitleRunProperties As New RunProperties
            ' Bold is placed ahead of Color to follow the element order the run properties schema
            ' defines.
            SubtitleRunProperties.Append(SubtitleBold)
            SubtitleRunProperties.Append(SubtitleColor)

            Dim SubtitleText As New Text With {
                .Space = SpaceProcessingModeValues.Preserve,
                .Text = TargetText
            }

            Dim SubtitleRun As New Run
            SubtitleRun.Append(SubtitleRunProperties)
            SubtitleRun.Append(SubtitleText)

            Dim SubtitleJustification As New Justification With {
                .Val = JustificationValues.Center
            }

            Dim SubtitleParagraphProperties As New ParagraphProperties
            SubtitleParagraphProperties.Append(SubtitleJustification)

            ReturnValue.Append(SubtitleParagraphProperties)
            ReturnValue.Append(SubtitleRun)
        Catch ex As Exception
            Throw New Exception("ResponseSummaryQuestionParagraph() ", ex)
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Places the question image and its chart in one centered paragraph, so they appear on the
    ''' same line with the image first.
    ''' </summary>
    Private Function ResponseSummaryImageAndChartParagraph(ByVal TargetImagePartID As String,
                                                           ByVal TargetChartPartRelationshipID As String,
                                                           ByVal TargetQuestionResponseSummary As QuestionResponseSummary) As Paragraph
        Dim ReturnValue As New Paragraph
        Try

            Dim ImageParagraphProperties As New ParagraphProperties
            Dim SlideJustification As New Justification
            ' The type is fully qualified, so the Wordprocessing JustificationValues is used
            ' rather than a same-named type from another Open XML namespace.
            SlideJustification.Val = DocumentFormat.OpenXml.Wordprocessing.JustificationValues.Center
            ImageParagraphProperties.Append(SlideJustification)
            ReturnValue.Append(ImageParagraphProperties)

            ' The image comes from the summary's QuestionImageFilePath and is tied to
            ' TargetImagePartID, which is expected to name an image part already related to the
            ' document.
            Dim ImageRun As Run = CreateResponseSummaryImageRun(TargetImagePartID,
                                                           TargetQuestionResponseSummary.QuestionImageFilePath)
            ReturnValue.Append(ImageRun)

            ' The chart run receives the whole summary together with the relationship ID of its
            ' chart part. A Nothing summary fails here or at the image run and is wrapped by the
            ' Catch below.
            Dim ChartRun As Run = CreateResponseSummaryChartRun(TargetChartPartRelationshipID,
                                                           TargetQuestionResponseSummary)
            ReturnValue.Append(ChartRun)
        Catch ex As Exception
            Throw New Exception("ResponseSummaryImageAndChartParagraph() ", ex)
        End Try
        Return ReturnValue
    End Function

End Class
