''' <summary>
''' How the audience screen shows a poll: the messages, the chart and its colours. ToCSVString
''' and New(csv) carry every setting as one line of comma-separated values.
''' </summary>
<Serializable()>
Public Class AudienceView

    ''' <summary>
    ''' Join writes enum properties as integers, so each value here is part of the saved format.
    ''' Renumbering a member changes how existing strings read back. The aliases at the end share
    ''' numbers with earlier members, so HideResponseSummary and None both save as 0.
    ''' </summary>
    Public Enum ResponseSummaryViewTypeEnumeration
        None = 0
        Slide = 1
        Summary = 2
        Both = 3
        NumberOfVotes = 4
        Percent = 5
        HideResponseSummary = None
        Numbers = NumberOfVotes
        Percentage = Percent
    End Enum

    ''' <summary>
    ''' Saved by number like the other enums, so the order of these three members must stay fixed.
    ''' </summary>
    Public Enum AnswerLabelTypeEnumeration
        Alphabetic = 0
        Number = 1
        Percentage = 2
    End Enum

    ''' <summary>
    ''' Same order as TemplateSettings.BackgroundStyleEnum.
    ''' </summary>
    Public Enum BackgroundStyleEnumeration
        Transparent = 0
        LightGlass = 1
        DarkGlass = 2
        SolidBlack = 3
        SolidWhite = 4
    End Enum

    ''' <summary>
    ''' HorizontalBar and VerticalBar alias Bar and Column, so a view set to VerticalBar saves as
    ''' "GraphType=2" and reads back as the same value.
    ''' </summary>
    Public Enum GraphTypeEnumeration
        None = 0
        Bar = 1
        Column = 2
        Pie = 3
        PieDoughnut = 4
        LineBar = 5
        LineColumn = 6
        HorizontalBar = Bar
        VerticalBar = Column
    End Enum

    Public Property AudienceMessage As String = String.Empty
    Public Property IdleStateMessage As String = String.Empty
    ''' <summary>
    ''' New(csv) runs this initializer before Split. If the string has no OpenStateMessage item, the
    ''' view keeps this default.
    ''' </summary>
    Public Property OpenStateMessage As String = "Please Vote Now"
    Public Property ClosedStateMessage As String = String.Empty
    Public Property NonPollingMessageText As String = String.Empty
    Public Property IsResponseCounterVisible As Boolean
    Public Property DisplayOnSecondaryScreen As Boolean
    Public Property ResponseSummaryViewType As ResponseSummaryViewTypeEnumeration = ResponseSummaryViewTypeEnumeration.Slide
    Public Property AnswerLabelType As AnswerLabelTypeEnumeration = AnswerLabelTypeEnumeration.Alphabetic
    Public Property GraphType As GraphTypeEnumeration = GraphTypeEnumeration.Bar
    Public Property BackgroundStyle As BackgroundStyleEnumeration = BackgroundStyleEnumeration.LightGlass
    ''' <summary>
    ''' The answer ordinals to highlight, comma separated, for example "2,4".
    ''' </summary>
    Public Property HighlightAnswerOrdinals As String = String.Empty
    ''' <summary>
    ''' Each colour channel is its own property, so each becomes its own Name=Value item. Values are
    ''' not range-checked when read back.
    ''' </summary>
    Public Property ForegroundRed As Integer
    Public Property ForegroundGreen As Integer
    Public Property ForegroundBlue As Integer
    ''' <summary>
    ''' Written with the invariant culture, so 0.5 is saved as "0.5" whatever the machine's locale
    ''' is.
    ''' </summary>
    Public Property DropShadowOpacity As Double
    Public Property DropShadowRed As Integer
    Public Property DropShadowGreen As Integer
    Public Property DropShadowBlue As Integer
    Public Property DataPoint1ForegroundRed As Integer
    Public Property DataPoint1ForegroundGreen As Integer
    Public Property DataPoint1ForegroundBlue As Integer
    Public Property DataPoint2ForegroundRed As Integer
    Public Property DataPoint2ForegroundGreen As Integer
    Public Property DataPoint2ForegroundBlue As Integer
    Public Property DataPoint3ForegroundRed As Integer
    Public Property DataPoint3ForegroundGreen As Integer
    Public Property DataPoint3ForegroundBlue As Integer
    Public Property DataPoint4ForegroundRed As Integer
    Public Property DataPoint4ForegroundGreen As Integer
    Public Property DataPoint4ForegroundBlue As Integer
    Public Property DataPoint5ForegroundRed As Integer
    Public Property DataPoint5ForegroundGreen As Integer
    Public Property DataPoint5ForegroundBlue As Integer
    Public Property DataPoint6ForegroundRed As Integer
    Public Property DataPoint6ForegroundGreen As Integer
    Public Property DataPoint6ForegroundBlue As Integer
    Public Property DataPoint7ForegroundRed As Integer
    Public Property DataPoint7ForegroundGreen As Integer
    Public Property DataPoint7ForegroundBlue As Integer
    Public Property DataPoint8ForegroundRed As Integer
    Public Property DataPoint8ForegroundGreen As Integer
    Public Property DataPoint8ForegroundBlue As Integer
    Public Property DataPoint9ForegroundRed As Integer
    Public Property DataPoint9ForegroundGreen As Integer
    Public Property DataPoint9ForegroundBlue As Integer
    Public Property DataPoint10ForegroundRed As Integer
    Public Property DataPoint10ForegroundGreen As Integer
    Public Property DataPoint10ForegroundBlue As Integer

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Field initializers run before this body, so only the properties named in the string are
    ''' overwritten. A null or empty string leaves every default.
    ''' </summary>
    Public Sub New(ByVal CSVString As String)
        Me.FromCSVString(CSVString)
    End Sub

    ''' <summary>
    ''' Split finds each item by property name, so the order of items in the string does not matter.
    ''' </summary>
    Public Function ToCSVString() As String
        Return ViewCSV.Join(Me)
    End Function

    ''' <summary>
    ''' When called on an existing instance, properties absent from the string keep their current
    ''' values rather than being reset.
    ''' </summary>
    Public Sub FromCSVString(ByVal CSVString As String)
        ViewCSV.Split(Me, CSVString)
    End Sub
End Class

''' <summary>
''' What the presenter's screen shows: its messages and how many answers a new slide gets.
''' </summary>
<Serializable()>
Public Class PresenterView

    Public Enum AnswerCountTypeEnumeration
        Variable = 0
        Fixed = 1
        [Global] = 2
    End Enum

    Public Property PresenterMessage As String = String.Empty
    Public Property IdleStateMessage As String = String.Empty
    Public Property OpenStateMessage As String = String.Empty
    Public Property ClosedStateMessage As String = String.Empty
    Public Property AnswerCountType As AnswerCountTypeEnumeration = AnswerCountTypeEnumeration.Variable
    ''' <summary>
    ''' Survives a round trip like any other Integer property, for example as
    ''' "DefaultAnswerCount=4".
    ''' </summary>
    Public Property DefaultAnswerCount As Integer = 4

    Public Sub New()
    End Sub

    Public Sub New(ByVal CSVString As String)
        Me.FromCSVString(CSVString)
    End Sub

    Public Function ToCSVString() As String
        Return ViewCSV.Join(Me)
    End Function

    Public Sub FromCSVString(ByVal CSVString As String)
        ViewCSV.Split(Me, CSVString)
    End Sub
End Class

''' <summary>
''' What a participant's device shows: its messages and background picture.
''' </summary>
<Serializable()>
Public Class ParticipantView
    Public Property ParticipantMessage As String = String.Empty
    Public Property IdleStateMessage As String = String.Empty
    Public Property OpenStateMessage As String = String.Empty
    Public Property ClosedStateMessage As String = String.Empty
    Public Property BackgroundImageURL As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal CSVString As String)
        Me.FromCSVString(CSVString)
    End Sub

    Public Function ToCSVString() As String
        Return ViewCSV.Join(Me)
    End Function

    Public Sub FromCSVString(ByVal CSVString As String)
        ViewCSV.Split(Me, CSVString)
    End Sub
End Class

''' <summary>
''' Writes a view's settings as "Name=Value" items joined by commas, and reads them back. Commas
''' and equal signs inside a value are escaped, so messages keep them.
''' </summary>
Friend Module ViewCSV

    ''' <summary>
    ''' Writes every writable, non-indexed public property of the view's runtime type. For example,
    ''' GraphType Column becomes "GraphType=2" and a Nothing value becomes "Name=".
    ''' </summary>
    Friend Function Join(ByVal View As Object) As String
        Dim Items As New List(Of String)
        For Each Prop As Reflection.PropertyInfo In View.GetType().GetProperties()
            ' Read-only properties could not be set again by Split, and indexed properties cannot
            ' be read with a Nothing index argument.
            If Not Prop.CanWrite OrElse Prop.GetIndexParameters().Length > 0 Then Continue For
            Dim Value As Object = Prop.GetValue(View, Nothing)
            Dim Text As String = If(Value Is Nothing, String.Empty, If(Prop.PropertyType.IsEnum, CInt(Value).ToString(), Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)))
            Items.Add(Prop.Name & "=" & Escape(Text))
        Next
        ' A type with no writable properties yields an empty string, which Split treats as "change
        ' nothing".
        Return String.Join(",", Items)
    End Function

    Friend Sub Split(ByVal View As Object, ByVal CSVString As String)
        If String.IsNullOrEmpty(CSVString) Then Exit Sub
        ' Splitting on raw commas is valid only because Escape has turned every comma inside a
        ' value into %2C.
        For Each Item As String In CSVString.Split(","c)
            Dim EqualAt As Integer = Item.IndexOf("="c)
            ' A result of -1 means no "=" and 0 means an empty name; both items are skipped.
            If EqualAt < 1 Then Continue For
            ' The name match is case-sensitive, and names the view type lacks are ignored. Items
            ' written by another view type therefore pass through harmlessly.
            Dim Prop As Reflection.PropertyInfo = View.GetType().GetProperty(Item.Substring(0, EqualAt))
            If Prop Is Nothing OrElse Not Prop.CanWrite Then Continue For
            Dim Text As String = Unescape(Item.Substring(EqualAt + 1))
            If Prop.PropertyType.IsEnum Then
                ' Enum.ToObject accepts numbers that match no member. Non-numeric text makes CInt
                ' throw, and nothing here catches it, so items after it are not applied.
                Prop.SetValue(View, [Enum].ToObject(Prop.PropertyType, CInt(Text)), Nothing)
            Else
                ' Covers the String, Integer, Boolean and Double properties. Empty text for a
                ' number or Boolean throws, while for a String it gives an empty string.
                Prop.SetValue(View, Convert.ChangeType(Text, Prop.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
            End If
        Next
    End Sub

    Private Function Escape(ByVal Text As String) As String
        ' "%" is replaced first so that the percent signs added by the next two replacements are
        ' not escaped again. For example, "50%, ok" becomes "50%25%2C ok".
        Return Text.Replace("%", "%25").Replace(",", "%2C").Replace("=", "%3D")
    End Function

    Private Function Unescape(ByVal Text As String) As String
        ' This runs in reverse order with "%25" last. A literal "%2C" in a message, saved as
        ' "%252C", therefore comes back as "%2C" and not as a comma.
        Return Text.Replace("%3D", "=").Replace("%2C", ",").Replace("%25", "%")
    End Function
End Module
