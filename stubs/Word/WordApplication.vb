' A stand-in for Microsoft.Office.Interop.Word (Word, a host program that is not here). This is not
' the real thing: a document holds the tables pasted into it as text; nothing is shown or saved.
Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' The delegate is never invoked here: this stub has no Quit method and never raises Quit,
    ''' while Word raises it when the application closes.
    ''' </summary>
    Public Delegate Sub ApplicationEvents4_QuitEventHandler()

    Public Class Application
        Public Event Quit As ApplicationEvents4_QuitEventHandler

        Public Property Visible As Boolean
        ''' <summary>
        ''' The version is fixed at 16.0 in this stub, while Word reports the version of the running
        ''' application.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Documents As New Documents
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Inherits List(Of Document)

        Public Overloads Function Add(Optional ByVal Template As Object = Nothing) As Document
            Dim newDocument As New Document
            MyBase.Add(newDocument)
            Return newDocument
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property ActiveWindow As New Window
        Public ReadOnly Property Content As New Range
        Public ReadOnly Property Tables As Tables
            Get
                Return Content.Tables
            End Get
        End Property
    End Class

    Public Class Window
        Public ReadOnly Property View As New View
        Public Property Visible As Boolean
    End Class

    Public Class View
        Public Property Type As WdViewType = WdViewType.wdNormalView
    End Class

    Public Class Range
        Private Const ClipboardDataName As String = "StandIn.Clipboard"

        Public ReadOnly Property Tables As New Tables

        ''' <summary>
        ''' Pastes the stand-in clipboard (tab-separated lines, as the Excel stand-in copies them)
        ''' as a table.
        ''' </summary>
        Public Sub PasteAndFormat(ByVal Type As WdRecoveryType)
            ' Reads text from an AppDomain data slot, not the system clipboard that Word pastes
            ' from, and throws when the slot holds no string; each CRLF line becomes a row split
            ' on tabs, and no formatting is kept.
            Dim copied As String = TryCast(AppDomain.CurrentDomain.GetData(ClipboardDataName), String)
            If copied Is Nothing Then Throw New InvalidOperationException("The clipboard is empty.")
            Tables.Add(New Table(copied.Split({vbCrLf}, StringSplitOptions.None).Select(Function(line) line.Split(ControlChars.Tab).ToList()).ToList()))
        End Sub
    End Class

    Public Class Tables
        Inherits List(Of Table)

        Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As Table
            Get
                Return MyBase.Item(Index - 1)
            End Get
        End Property
    End Class

    Public Class Table
        Public Sub New(ByVal cells As List(Of List(Of String)))
            Me.Cells = cells
        End Sub

        Public ReadOnly Property Cells As List(Of List(Of String))
        Public Property AllowAutoFit As Boolean
        Public ReadOnly Property Columns As New Columns
        Public Property AutoFit As WdAutoFitBehavior = WdAutoFitBehavior.wdAutoFitFixed

        Public Sub AutoFitBehavior(ByVal Behavior As WdAutoFitBehavior)
            AutoFit = Behavior
        End Sub
    End Class

    Public Class Columns
        Public ReadOnly Property Borders As New Borders
    End Class

    Public Class Borders
        Private ReadOnly _Edges As New Dictionary(Of Integer, Border)

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Border
            Get
                If Not _Edges.ContainsKey(Index) Then _Edges(Index) = New Border
                Return _Edges(Index)
            End Get
        End Property

        Public Property Shadow As Boolean
    End Class

    Public Class Border
        Public Property LineStyle As WdLineStyle
        Public Property LineWidth As WdLineWidth
        Public Property Color As WdColor
    End Class

    Public Enum WdViewType
        wdNormalView = 1
        wdWebView = 6
    End Enum

    Public Enum WdRecoveryType
        wdFormatOriginalFormatting = 16
    End Enum

    Public Enum WdAutoFitBehavior
        wdAutoFitFixed = 0
        wdAutoFitContent = 1
    End Enum

    Public Enum WdLineStyle
        wdLineStyleNone = 0
        wdLineStyleSingle = 1
    End Enum

    Public Enum WdLineWidth
        wdLineWidth050pt = 4
    End Enum

    Public Enum WdColor
        wdColorWhite = 16777215
    End Enum

End Namespace
