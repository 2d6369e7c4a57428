' Holds the slide show's general settings and passes the person's choices on to listeners. The
' public Set methods store nothing; each sends a fixed property name and the new value through the
' Friend GeneralSettingsPropertySet event. The Friend Raise methods fire the matching public On
' events for outside listeners. ColorSchemes is the only stored state and the only member that
' raises PropertyChanged, so bindings are told only when the whole collection is replaced. Each
' Raise and Set method wraps its call so that an exception thrown by a handler goes to
' ExceptionHandler rather than to the caller.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Data
Imports System.Windows.Media

Public Class GeneralSettings
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged for data binding. Only the ColorSchemes setter calls it, and the name
    ''' passed must match the property name exactly for bound targets to refresh.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(name As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))

    End Sub

    ' This event is fired whenever one of the GeneralSettings values is set by the person as they work
    ' with the control.
    Friend Event GeneralSettingsPropertySet(propertyName As String, propertyValue As Object)
    ''' <summary>
    ''' Sends each Set method's name/value pair to GeneralSettingsPropertySet. Subscribers tell the
    ''' settings apart only by the string name, so changing a literal in a Set method changes what
    ''' they receive.
    ''' </summary>
    Private Sub OnPropertyChanged(propertyName As String, propertyValue As Object)

        RaiseEvent GeneralSettingsPropertySet(propertyName, propertyValue)

    End Sub

    ''' <summary>
    ''' Created when the field is initialized, so the constructor can add the default scheme
    ''' straight away.
    ''' </summary>
    Private _colorSchemes As New ObservableCollection(Of ColorScheme)
    Public Property ColorSchemes As ObservableCollection(Of ColorScheme)
        Set(value As ObservableCollection(Of ColorScheme))
            ' Replacing the collection notifies bindings. However, the Name sort set in the
            ' constructor belongs to the default view of the old collection, so a new collection's
            ' view starts without that sort.
            _colorSchemes = value
            NotifyPropertyChanged("ColorSchemes")
        End Set
        Get
            Return _colorSchemes
        End Get
    End Property


#Region "events"
    Public Event OnColorSchemeSelected(ColorSchemeSelected As String)
    Friend Sub RaiseColorSchemeSelected(ColorSchemeSelected As String)
        ' RaiseEvent runs the handlers synchronously. If one throws, the catch logs it under a
        ' label such as 'GeneralSettings.RaiseColorSchemeSelected', and handlers after it in the
        ' invocation list don't run. The other Raise methods follow the same pattern.
        Try

            RaiseEvent OnColorSchemeSelected(ColorSchemeSelected)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ' this event is raised when the person changes the foreground color of the slide show. 
    Public Event OnForegroundColorSelected(TargetForegroundColor As Color)
    Friend Sub RaiseForegroundColorSelected(targetForegroundColor As Color)
        Try

            RaiseEvent OnForegroundColorSelected(targetForegroundColor)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Event OnBackgroundStyleSelected(TargetBackgroundStyle As Enums.BackgroundStyleEnumeration)
    Friend Sub RaiseBackgroundStyleSelected(TargetBackgroundStyle As Enums.BackgroundStyleEnumeration)
        Try

            RaiseEvent OnBackgroundStyleSelected(TargetBackgroundStyle)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Public Event OnShowDropShadowSelected(ShowDropShadow As Boolean)
    Friend Sub RaiseShowDropShadowSelected(showDropShadow As Boolean)
        Try

            RaiseEvent OnShowDropShadowSelected(showDropShadow)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Event OnPleaseVoteNowPostionSelected(position As Enums.PleaseVoteNowPosition)
    Friend Sub RaisePleaseVoteNowPositionSelected(position As Enums.PleaseVoteNowPosition)
        Try

            RaiseEvent OnPleaseVoteNowPostionSelected(position)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Event OnVotingOpenMessageChanged(customMessage As String)
    Friend Sub RaiseVotingOpenMessageChanged(message As String)
        Try

            RaiseEvent OnVotingOpenMessageChanged(message)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

#End Region

#Region "methods"
    ''' <summary>
    ''' Unlike the Raise methods, the Set methods raise no public event; they only pass the value to
    ''' GeneralSettingsPropertySet. This one uses the key 'ColorScheme', and the others use
    ''' 'ForegroundColor', 'BackgroundStyle', 'ShowDropShadow', 'PleaseVoteNowPosition' and
    ''' 'PleaseVoteNowMessage'.
    ''' </summary>
    Public Sub SetColorScheme(ColorSchemeName As String)
        ' Description:  This method raises an event when a new ColorScheme
        '               is selected.
        Try
            OnPropertyChanged("ColorScheme", ColorSchemeName)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Sub SetForegroundColor(ForegroundColor As Color)
        Try
            ' The Color structure is boxed into Object here, so a subscriber must unbox it as
            ' Color.
            OnPropertyChanged("ForegroundColor", ForegroundColor)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub


    Public Sub SetBackgroundStyle(BackgroundStyle As Enums.BackgroundStyleEnumeration)
        Try
            OnPropertyChanged("BackgroundStyle", BackgroundStyle)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Sub SetShowDropShadow(ShowDropShadow As Boolean)
        Try
            OnPropertyChanged("ShowDropShadow", ShowDropShadow)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub
    Public Sub SetPleaseVoteNowPostion(position As Enums.PleaseVoteNowPosition)
        Try
            OnPropertyChanged("PleaseVoteNowPosition", position)

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Public Sub New()

        ' Seeds one scheme so a new instance never has an empty list. Its Colors list keeps the
        ' order in which they are added: Gold, Black, White.
        Dim newCs As New ColorScheme() With {.Name = "Default"}

        newCs.Colors.Add(Colors.Gold)
        newCs.Colors.Add(Colors.Black)
        newCs.Colors.Add(Colors.White)

        ColorSchemes.Add(newCs)

        ' Sorts only the shared default view by Name, not the collection itself. If a scheme named
        ' 'Autumn' is added later, bound lists show Autumn before Default, while ColorSchemes
        ' still holds Default at index 0. Refresh rebuilds the view with the new sort.
        With CollectionViewSource.GetDefaultView(ColorSchemes)

            .SortDescriptions.Clear()
            .SortDescriptions.Add(New System.ComponentModel.SortDescription("Name", System.ComponentModel.ListSortDirection.Ascending))
            .Refresh()

        End With

    End Sub

    Private Sub ColorSchemeCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

    End Sub

    Public Sub SetVotingOpenMessage(message As String)
        Try
            ' The key is 'PleaseVoteNowMessage', not 'VotingOpenMessage', so subscribers must
            ' match on that string.
            OnPropertyChanged("PleaseVoteNowMessage", message)

        Catch ex As Exception

            ' Logs under the plain label 'SetVotingOpenMessage' rather than the Type.Method label
            ' that the other methods build.
            ExceptionHandler.HandleException("SetVotingOpenMessage", ex)

        End Try
    End Sub

#End Region

End Class
