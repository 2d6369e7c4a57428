Imports System.ComponentModel

''' <summary>
''' The titles that every report definition carries.
''' </summary>
<Serializable()>
Public MustInherit Class ReportDefinition
    Public Property ReportTitle As String = String.Empty
    Public Property ReportSubtitle As String = String.Empty
    Public Property ReportDescriptor As String = String.Empty
    Public Property ReportNote As String = String.Empty
End Class

''' <summary>
''' What a comparison report compares: polling sessions of one template, each a point.
''' </summary>
<Serializable()>
Public MustInherit Class TemplateComparisonReportDefinition
    Inherits ReportDefinition
    Public Property TemplateSessionKey As String = String.Empty
    Public Property IncludeTotalComparisonPoint As Boolean
    Public Property ComparisonPointDefinitions As New BindingList(Of ComparisonPointDefinition)
End Class

<Serializable()>
Public Class SessionComparisonReportDefinition
    Inherits TemplateComparisonReportDefinition
End Class

<Serializable()>
Public Class QuestionComparisonReportDefinition
    Inherits TemplateComparisonReportDefinition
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
    Inherits ReportDefinition
    Public Property MasterSessionKey As String = String.Empty
    Public Property IncludeTotalComparisonPoint As Boolean
    Public Property PollingSessionsBySubscriptions As New BindingList(Of PollingSessionsBySubscription)
End Class

<Serializable()>
Public Class MasterQuestionMergeReportDefinition
    Inherits ReportDefinition
    Public Property MasterSessionKey As String = String.Empty
    Public Property PollingSessionsBySubscriptions As New BindingList(Of PollingSessionsBySubscription)
End Class
