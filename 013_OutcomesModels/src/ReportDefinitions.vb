Imports System.ComponentModel

''' <summary>
''' What a session comparison report compares: polling sessions of one template, each a point.
''' </summary>
<Serializable()>
Public Class SessionComparisonReportDefinition
    Public Property TemplateSessionKey As String = String.Empty
    Public Property IncludeTotalComparisonPoint As Boolean
    Public Property ComparisonPointDefinitions As New BindingList(Of ComparisonPointDefinition)
    Public Property ReportTitle As String = String.Empty
    Public Property ReportSubtitle As String = String.Empty
    Public Property ReportDescriptor As String = String.Empty
    Public Property ReportNote As String = String.Empty
End Class

<Serializable()>
Public Class QuestionComparisonReportDefinition
    Public Property TemplateSessionKey As String = String.Empty
    Public Property IncludeTotalComparisonPoint As Boolean
    Public Property ComparisonPointDefinitions As New BindingList(Of ComparisonPointDefinition)
    Public Property ReportTitle As String = String.Empty
    Public Property ReportSubtitle As String = String.Empty
    Public Property ReportDescriptor As String = String.Empty
    Public Property ReportNote As String = String.Empty
End Class

''' <summary>
''' One point of a comparison: a polling session and its label.
''' </summary>
<Serializable()>
Public Class ComparisonPointDefinition
    Public Property ComparisonPointKey As String = String.Empty
    Public Property ComparisonPointLabel As String = String.Empty
End Class

''' <summary>
''' What a master question report takes: the polling sessions of each subscription that were run
''' from one master session.
''' </summary>
<Serializable()>
Public Class MasterQuestionComparisonReportDefinition
    Public Property MasterSessionKey As String = String.Empty
    Public Property IncludeTotalComparisonPoint As Boolean
    Public Property PollingSessionsBySubscriptions As New BindingList(Of PollingSessionsBySubscription)
    Public Property ReportTitle As String = String.Empty
    Public Property ReportSubtitle As String = String.Empty
    Public Property ReportDescriptor As String = String.Empty
    Public Property ReportNote As String = String.Empty
End Class

<Serializable()>
Public Class MasterQuestionMergeReportDefinition
    Public Property MasterSessionKey As String = String.Empty
    Public Property PollingSessionsBySubscriptions As New BindingList(Of PollingSessionsBySubscription)
    Public Property ReportTitle As String = String.Empty
    Public Property ReportSubtitle As String = String.Empty
    Public Property ReportDescriptor As String = String.Empty
    Public Property ReportNote As String = String.Empty
End Class
