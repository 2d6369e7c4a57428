' Represents one received text message with its participant, keypad, time and text, raising
' PropertyChanged for the key, the text and the display flag. TextItems splits the text into items
' by turning each separator string into "|" and splitting on that. It uses a default separator set
' that the constructors fill, unless a caller passes its own set. ToTextMessageHeader copies the
' identifying fields, but not the text, into a header object.
Imports System.ComponentModel

<Serializable()> _
Public Class TextMessage
    Implements INotifyPropertyChanged


    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _TextMessageKey As String
    Public Property TextMessageKey() As String
        Get
            Return _TextMessageKey
        End Get
        Set
            _TextMessageKey = Value
            OnPropertyChanged("TextMessageKey")
        End Set
    End Property

    ''' <summary>
    ''' Unlike TextMessageKey and Text, this setter raises no PropertyChanged, and neither do the
    ''' setters for KeypadID and RecordedDateTime, so bound views do not see their changes.
    ''' </summary>
    Private _ParticipantKey As String
    Public Property ParticipantKey() As String
        Get
            Return _ParticipantKey
        End Get
        Set
            _ParticipantKey = Value
        End Set
    End Property

    Private _KeypadID As Integer
    Public Property KeypadID() As Integer
        Get
            Return _KeypadID
        End Get
        Set
            _KeypadID = Value
        End Set
    End Property

    Private _RecordedDateTime As DateTime = DateTime.MinValue
    Public Property RecordedDateTime() As DateTime
        Get
            Return _RecordedDateTime
        End Get
        Set
            _RecordedDateTime = Value
        End Set
    End Property

    Private _Text As String = String.Empty
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set
            _Text = Value
            OnPropertyChanged("Text")
        End Set
    End Property

    Private _IsAvailableForDisplay As Boolean = True
    Property IsAvailableForDisplay As Boolean
        Get
            Return _IsAvailableForDisplay
        End Get
        Set
            _IsAvailableForDisplay = Value
            OnPropertyChanged("IsAvailableForDisplay")
        End Set
    End Property

    Public Overrides Function ToString() As String
        Try
            ' The & operator converts the date using the current culture's format.
            Return "RecordedDateTime=" & RecordedDateTime & " (ParticipantKey=" & Me.ParticipantKey & "): Text=" & Me.Text
        Catch ex As Exception
            Throw New Exception("TextMessage.ToString()", ex)
        End Try
    End Function

    ''' <summary>
    ''' Each constructor fills this list. Calling SetDefaultWhiteSpaceItems again appends
    ''' duplicates, which only repeat a Replace that has nothing left to replace.
    ''' </summary>
    Private DefaultWhiteSpaceItems As New BindingList(Of String)

    Sub New()
        Me.SetDefaultWhiteSpaceItems()
    End Sub

    ''' <summary>
    ''' A key is generated whatever GenerateKey holds; the argument appears only in the error text.
    ''' </summary>
    Public Sub New(ByVal GenerateKey As Boolean)

        Try
            Me.TextMessageKey = Common.GenerateNewKey()
            Me.SetDefaultWhiteSpaceItems()
        Catch ex As Exception
            Common.HandleException("New(" & GenerateKey & ")", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Creates a TextMessageHeader object based on this Text Message
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToTextMessageHeader() As TextMessageHeader
        ' The header is created before the Try, so a failure while copying still returns a header
        ' holding the fields copied so far.
        Dim OutputTextMessageHeader As New TextMessageHeader
        Try
            With OutputTextMessageHeader
                .TextMessageKey = Me.TextMessageKey
                .RecordedDateTime = Me.RecordedDateTime
                .KeypadID = Me.KeypadID
                .ParticipantKey = Me.ParticipantKey
                .IsAvailableForDisplay = Me.IsAvailableForDisplay
            End With
        Catch ex As Exception
            Common.HandleException("ToTextMessageHeader()", ex)
        End Try
        Return OutputTextMessageHeader
    End Function

    Public Sub SetDefaultWhiteSpaceItems()
        Try
            Me.DefaultWhiteSpaceItems.Add(".")
            Me.DefaultWhiteSpaceItems.Add("!")
            Me.DefaultWhiteSpaceItems.Add("?")
            Me.DefaultWhiteSpaceItems.Add(" ")
            Me.DefaultWhiteSpaceItems.Add(",")
            Me.DefaultWhiteSpaceItems.Add("'")
            Me.DefaultWhiteSpaceItems.Add("(")
            Me.DefaultWhiteSpaceItems.Add(")")
        Catch ex As Exception
            Common.HandleException("SetDefaultWhiteSpaceItems()", ex)
        End Try
    End Sub

    Public Function TextItems(ByVal MaxTextItemsToReturn As Integer) As BindingList(Of String)
        Dim outputList As New BindingList(Of String)
        Try
            ' Delegates with the default separators, which a constructor must have filled first;
            ' if none were filled, the text comes back as a single item.
            outputList = Me.TextItems(MaxTextItemsToReturn, Me.DefaultWhiteSpaceItems)
        Catch ex As Exception
            Common.HandleException("TextItems(1)", ex)
        End Try
        Return outputList
    End Function
    Public Function TextItems(ByVal MaxTextItemsToReturn As Integer, ByVal WhiteSpaceItems As BindingList(Of String)) As BindingList(Of String)

        Dim outputList As New BindingList(Of String)


        Try

            Const newDelimiter As String = "|" 'Must be in "|" format as the " " is replaced with this value

            Dim TextWithDelimiters As String = Me.Text

            'Purpose of below code is to truly tokenize the string using the delimiter 
            For Each whiteSpaceItem As String In WhiteSpaceItems
                ' Separators are replaced in list order, so a multi-character separator must come
                ' before any of its own characters. A "|" already in the text also splits. Example
                ' with the defaults: "Yes, go!" becomes "Yes||go|", which splits into "Yes", "",
                ' "go" and "".
                TextWithDelimiters = TextWithDelimiters.Replace(whiteSpaceItem, newDelimiter)
            Next

            Dim totalTextItemsList As String()
            If MaxTextItemsToReturn > 0 Then
                ' The count caps the array length, and the last element holds the unsplit rest: "a
                ' b c d" with 2 gives "a" and "b|c|d".
                totalTextItemsList = TextWithDelimiters.Split(newDelimiter.ToCharArray(), MaxTextItemsToReturn)
            Else
                ' Zero or less means no limit. Consecutive separators yield empty items, and empty
                ' Text yields one empty item.
                totalTextItemsList = TextWithDelimiters.Split(newDelimiter.ToCharArray())
            End If

            If totalTextItemsList IsNot Nothing Then
                For Each textItem As String In totalTextItemsList
                    ' Empty items from adjacent or trailing separators are kept, so any counts
                    ' built from this list include them.
                    outputList.Add(textItem)
                Next
            End If

        Catch ex As Exception
            Common.HandleException("TextItems(2)", ex)
        End Try

        Return outputList
    End Function

End Class
