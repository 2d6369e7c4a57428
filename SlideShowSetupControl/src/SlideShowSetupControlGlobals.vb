Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Settings shared by every setup control; the on-fly answers panel shows while OnFlyControlEnabled is True.
''' </summary>
Public Module SlideShowSetupControlGlobals
    ''' <summary>
    ''' The ReadOnly property is initialised once, so every reader shares one instance and changes
    ''' go through its setters rather than by replacing it.
    ''' </summary>
    Public ReadOnly Property InitialCommonSettings As New CommonSettings
End Module

Public Class CommonSettings
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Starting False keeps the panel collapsed until something sets it.
    ''' </summary>
    Private _OnFlyControlEnabled As Boolean = False
    Public Property OnFlyControlEnabled As Boolean
        Get
            Return _OnFlyControlEnabled
        End Get
        Set(value As Boolean)
            ' The event is raised on every assignment, even when the value is unchanged, so bound
            ' views re-read it each time.
            _OnFlyControlEnabled = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("OnFlyControlEnabled"))
        End Set
    End Property
End Class

Public Class OnFlyControlEnabledVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Anything that is not a Boolean, including Nothing, falls through to Collapsed.
        If TypeOf value Is Boolean AndAlso CBool(value) Then
            Return Visibility.Visible
        End If
        Return Visibility.Collapsed
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only Visible maps back to True; Hidden and Collapsed both give False.
        Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
    End Function
End Class
