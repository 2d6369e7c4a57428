' Holds which kind of session data a slide import carries, and raises PropertyChanged on every set
' so that listeners see the new choice.
Imports System.ComponentModel

Public Class ImportSlidePod
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Any caller may raise a notification for any name, and listeners match on the string, so the
    ''' name passed must spell the property exactly.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region


#Region "Constructors"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The values count up from zero, so a new pod starts as DefaultBackground until
    ''' SessionImportDataType is set.
    ''' </summary>
    Public Enum SessionImportDataTypeEnumeration
        DefaultBackground
        Teams
        CategoryQuestions
        TitleSlide
    End Enum

    Private _SessionImportDataType As SessionImportDataTypeEnumeration
    Public Property SessionImportDataType() As SessionImportDataTypeEnumeration
        Get
            Return _SessionImportDataType
        End Get
        Set(ByVal value As SessionImportDataTypeEnumeration)
            ' The notification fires even when the new value equals the old one.
            _SessionImportDataType = value
            OnPropertyChanged("SessionImportDataType")
        End Set
    End Property

#End Region

End Class
