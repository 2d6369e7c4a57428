Imports System.ComponentModel


''' <summary>
''' Through IDataErrorInfo, WPF bindings that validate on data errors query Item by property name.
''' Only ParticipantTag has a rule; every other column returns an empty string, which counts as
''' valid.
''' </summary>
Public Class ParticipantViewModel
    Implements INotifyPropertyChanged
    Implements IDataErrorInfo

#Region "Constructor"

    Public Sub New()

    End Sub

#End Region


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Shared Event ValidationEnforced()

    ''' <summary>
    ''' Shared by every participant. While it is False, the AllowDeletionFlag and ShowTrashIcon
    ''' setters keep their stored values but still raise notifications.
    ''' </summary>
    Public Shared Property AllowLateComerDeletionFlag As Boolean

    

    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        'NOTE: When the ParticipantTag Property changes, it should trigger it's Validation rules
        '      (i.e. firing/raising this PropertyChangedEvent at MainWindow.xaml.vb code-behind
        '      thereby allowing it to view the ParticipantTag change. This is so that it 
        '       can implement the UI Binding Validation-Rules feature (i.e. the RED box outline
        '       when Invalid, and No-RED box outline when Validated). GOOD STUFF.
        'OTHERWISE, without this Property Change event trigger being fired, the Validation-Rules feature
        'will NOT be incorporated. You will have to make your own implementation then!
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


    ''' <summary>
    ''' Used to display Instance member ParticipantKey. ONLY for DISPLAY PURPOSES. Do NOT USE for VALIDATION.
    ''' CAN be used to DELETE the participant in the LIST of Participants.
    ''' </summary>
    ''' <remarks></remarks>

    Private _DisplayParticipantKey As String
    Public Property DisplayParticipantKey As String
        Get
            Return _DisplayParticipantKey
        End Get
        Set(value As String)
            _DisplayParticipantKey = value
            NotifyPropertyChanged("DisplayParticipantKey")
        End Set
    End Property

    Private _ParticipantKey As String = String.Empty
    Public Property ParticipantKey As String
        Get
            Return _ParticipantKey
        End Get
        Set(value As String)
            _ParticipantKey = value
            NotifyPropertyChanged("ParticipantKey")
        End Set
    End Property

    ' This property is used for validation
    Private _ParticipantTag As String = String.Empty
    Public Property ParticipantTag As String
        Get
            'Get ret-val from repository
            Return _ParticipantTag
        End Get
        Set(value As String)
            'Save value to repository
            _ParticipantTag = value

            'In order to make the validation feature work we have to turn ON keypad capability so that DATA-BINDING with INPUT even SERVES(activates) CONSTANTLY (UNLIKE ToggleButton)
            _ParticipantTag = _ParticipantTag.ToUpper()

            ' A blank or whitespace-only tag marks the row as deletable. A filled-in tag unchecks
            ' the row, which also hides the trash icon.
            If (String.IsNullOrWhiteSpace(value) = True) Then
                AllowDeletionFlag = True
            Else
                AllowDeletionFlag = False
                IsChecked = False
            End If

            'Notify UI that this property has changed
            NotifyPropertyChanged("ParticipantTag")
        End Set
    End Property


    ''' <summary>
    ''' One shared instance validates the tags of all participants.
    ''' </summary>
    Public Shared ParticipantValidationManager As ParticipantValidationManager = New ParticipantValidationManager()
    Default Public ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
        Get
            'The point of using this property is soley to use it's VALUE (i.e. ByRef ErrMsgRetVal as String)
            Dim ErrMsgRetVal As String = String.Empty

            If (columnName.Equals("ParticipantTag"))
                ' The error sound plays, in the background, on every evaluation that fails. WPF
                ' may query the same tag more than once per edit.
                If (ParticipantValidationManager.IsValidKeypadTag(_ParticipantTag, True, ErrMsgRetVal) = False) 
                    My.Computer.Audio.Play(My.Resources.autistic_lucario__error, AudioPlayMode.Background)

                    If (String.IsNullOrWhiteSpace(ParticipantTag) = False)
                    End If
                End If
            End If

            ' An empty string tells WPF the value is valid. Any other text is shown as the error.
            Return ErrMsgRetVal
        End Get
    End Property


    Private _IsChecked As Boolean
    Public Property IsChecked As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            _IsChecked = value
            ' The trash icon follows the check state, subject to the shared late-comer flag.
            ShowTrashIcon = _IsChecked
            NotifyPropertyChanged("IsChecked")

        End Set
    End Property


    Private _AllowDeletionFlag As Boolean = False
    Public Property AllowDeletionFlag As Boolean
        Get
            Return _AllowDeletionFlag
        End Get
        Set(value As Boolean)
            If (AllowLateComerDeletionFlag = True) Then
                _AllowDeletionFlag = value
            End If
            NotifyPropertyChanged("AllowDeletionFlag")
        End Set
    End Property

    Private _ShowTrashIcon As Boolean = False
    Public Property ShowTrashIcon As Boolean
        Get
            Return _ShowTrashIcon
        End Get
        Set(value As Boolean)
            If (AllowLateComerDeletionFlag = True) Then
                _ShowTrashIcon = value
            End If
            NotifyPropertyChanged("ShowTrashIcon")
        End Set
    End Property

    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.[Error]
        Get
            ' Nothing means there is no object-level error. Validation happens per property only.
            Return Nothing
        End Get
    End Property

End Class
