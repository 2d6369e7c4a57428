Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.ComponentModel

''' <summary>
''' This class holds participant name and identification information that is to be imported from a spreadsheet
''' </summary>
''' <remarks></remarks>
Public Class ImportedParticipant : Implements INotifyPropertyChanged 'implement lets this class raise a property changed event
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

#Region "PropertyChanged" 'Override PropertyChanged Event Method
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Integer representation of the keypad serial number as opposed to the HEX representation
    ''' </summary>
    ''' <remarks></remarks>
    Private _KeypadSerialNumberInteger As Integer
    Public Property KeypadSerialNumberInteger As Integer
        Get
            Return _KeypadSerialNumberInteger
        End Get
        Set(value As Integer)
            _KeypadSerialNumberInteger = value
            ' Setting the integer rewrites the hex as uppercase without leading zeros, e.g. 255
            ' gives "FF". Only the integer change is raised, not a hex change.
            _KeypadSerialNumberHex = _KeypadSerialNumberInteger.ToString("X")
            OnPropertyChanged("KeypadSerialNumberInteger")
        End Set
    End Property

    ''' <summary>
    ''' HEX string representation of the keypad serial number
    ''' </summary>
    ''' <remarks></remarks>
    Private _KeypadSerialNumberHex As String
    Public Property KeypadSerialNumberHex As String
        Get
            Return _KeypadSerialNumberHex
        End Get
        Set(value As String)
            _KeypadSerialNumberHex = value
            ' Nothing compares equal to "" here, so Nothing also resets the integer to 0.
            If _KeypadSerialNumberHex <> "" Then
                ' Hex without prefix, e.g. "1A" gives 26 and "FFFFFFFF" gives -1. Non-hex text or
                ' more than eight digits throws, after the hex field was already replaced, leaving
                ' the integer stale.
                _KeypadSerialNumberInteger = Integer.Parse(_KeypadSerialNumberHex, System.Globalization.NumberStyles.HexNumber)
            Else
                _KeypadSerialNumberInteger = 0
            End If

            ' Only the hex change is raised, not an integer change.
            OnPropertyChanged("KeypadSerialNumberHex")
        End Set
    End Property

    ''' <summary>
    ''' The last name in string format
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastName As String
    Public Property LastName As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
            ' Rebuilt on every name change, e.g. "Smith" and "Ann" give "Smith, Ann". Before
            ' FirstName is set, it reads "Smith, ".
            _LastFirstName = _LastName & ", " & _FirstName
            OnPropertyChanged("LastName")
            OnPropertyChanged("LastFirstName")
        End Set
    End Property

    ''' <summary>
    ''' The first name in string format
    ''' </summary>
    ''' <remarks></remarks>
    Private _FirstName As String
    Public Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
            _LastFirstName = _LastName & ", " & _FirstName
            OnPropertyChanged("FirstName")
            OnPropertyChanged("LastFirstName")
        End Set
    End Property

    ''' <summary>
    '''This is the sorting string built as LastName & ", " &  FirstName
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastFirstName As String
    ''' <summary>
    ''' No setter. Changes are reported by the LastName and FirstName setters.
    ''' </summary>
    Public ReadOnly Property LastFirstName As String
        Get
            Return _LastFirstName
        End Get
    End Property

    ''' <summary>
    ''' This string is used as a unique identifier
    ''' </summary>
    ''' <remarks></remarks>
    Private _ExternamIdentifier As String
    Public Property ExternamIdentifier As String
        Get
            Return _ExternamIdentifier
        End Get
        Set(value As String)
            _ExternamIdentifier = value
            OnPropertyChanged("ExternamIdentifier")
        End Set
    End Property
#End Region

End Class
