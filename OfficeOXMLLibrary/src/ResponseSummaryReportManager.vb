' Holds the state for one report built as a Word package, with question response summaries kept in
' a BindingList alongside a text message summary, display flags, theme, output location, integer
' ID counters, the main document body and chart workbook data. The constructor fills the
' summaries, message summary, body and chart data, so those are never Nothing after construction.
' Every other field keeps its language default until other code sets it.
Imports System.ComponentModel
Imports System.IO.Packaging
Imports System.Net.Mail

Imports System.Drawing.Imaging

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.ExtendedProperties
Imports DocumentFormat.OpenXml.Office2013.Word
Imports DocumentFormat.OpenXml.Office2010.Word
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures

Imports System.Xml.Serialization

Imports CloudVotePathsLocator
Imports EZVotePPTXParser

Imports OfficeAutomationLibrary


Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "Events"
    ''' <summary>
    ''' Declared Private, so callers can subscribe only through an INotifyPropertyChanged reference,
    ''' not through the class type itself.
    ''' </summary>
    Private Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Starts with empty summaries and body, and the blank workbook that each chart embeds.
    ''' </summary>
    Public Sub New()
        _ReportQuestionResponseSummaries = New BindingList(Of QuestionResponseSummary)
        _ReportTextMessageSummary = New TextMessageSummary
        _MainDocumentPartBody = New Wordprocessing.Body
        EmbeddedPackagePartChartData = CreateChartWorkbookData()
    End Sub
#End Region

#Region "Properties"
    Private _ReportName As String

    Private _ReportQuestionResponseSummaries As BindingList(Of QuestionResponseSummary)

    Private _ReportTextMessageSummary As TextMessageSummary

    ''' <summary>
    ''' All three flags start False, since the constructor leaves them unset.
    ''' </summary>
    Private _ShowText As Boolean
    Private _ShowImage As Boolean
    Private _ShowRating As Boolean

    Private _ImageAspectRatio As AspectRatioEnumeration
    Private _Theme As ThemeEnumeration
    Private _ReportFolderPath As String
    Private _ReportFileName As String

    ''' <summary>
    ''' Each counter starts at 0 because the constructor does not seed it.
    ''' </summary>
    Private _NextAvailableWordprocessingDocumentRelationshipID As Integer
    Private _NextAvailableMainDocumentPartRelationshipID As Integer
    Private _NextAvailableEmbeddedPackagePartRelationshipID As Integer
    Private _NextAvailableCustomXmlPartRelationshipID As Integer
    Private _NextAvailableGlossaryDocumentPartRelationshipID As Integer
    Private _NextAvailableChartSpaceRelationshipID As Integer
    Private _NextAvailableGraphicDataRelationshipID As Integer
    Private _NextAvailableBlipFillRelationshipID As Integer
    Private _NextAvailableID As Integer

    Private _MainDocumentPartBody As Wordprocessing.Body

    ''' <summary>
    ''' Unlike the chart data below, this stays Nothing after construction until other code assigns
    ''' it.
    ''' </summary>
    Private embeddedPackagePart1Data As String
    Private EmbeddedPackagePartChartData As String

#End Region

#Region "Methods"


#End Region
End Class
