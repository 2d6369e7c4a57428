' Holds settings objects for a slide-show setup control and passes setting changes on as events.
' Each settings class has two paths. Set methods raise a Friend property-set event that carries a
' string name and the boxed value, for code inside the assembly to act on. Raise methods fire the
' public selection events that outside listeners subscribe to. PollingInfoSettings and ColorScheme
' also implement INotifyPropertyChanged, so bound UI sees property assignments. Every Set and
' Raise method routes failures through ExceptionHandler, which rethrows, so a handler's exception
' reaches the caller wrapped with the class and method name.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports SlideShowSetupControl.Enums
Public Class PollingInfoSettings
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub NotifyPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
    ''' <summary>
    ''' Raised only by SetNumberOfAnswers through OnPropertyChanged. Because it is Friend, only code
    ''' in this assembly can subscribe.
    ''' </summary>
    Friend Event PollingInfoSettingsPropertySet(ByVal propertyName As String, ByVal propertyValue As Object)

    ''' <summary>
    ''' The setter notifies on every assignment, even when the value is unchanged. It does not raise
    ''' PollingInfoSettingsPropertySet or OnNumberOfAnswersSelected.
    ''' </summary>
    Public Property NumberOfAnswersSelected As NumberOfAnswersEnumeration
        Set(value As NumberOfAnswersEnumeration)
            _numberOfAnswersSelected = value
            NotifyPropertyChanged("NumberOfAnswersSelected")
        End Set
        Get
            Return _numberOfAnswersSelected
        End Get
    End Property


    Public Event OnNumberOfAnswersSelected(ByVal NumberOfAnswersSelected As NumberOfAnswersEnumeration)
    Public Event OnFlyAnswerSelecte(ByVal enable As Boolean)
    Public Event OnControlBarVisibilityChanged(ByVal enable As Boolean)
    ''' <summary>
    ''' Only raises the Friend event, using the name "NumberOfAnswers" rather than the property
    ''' name. NumberOfAnswersSelected keeps its old value unless a handler sets it. For example,
    ''' SetNumberOfAnswers(v) delivers ("NumberOfAnswers", v) to handlers and nothing else.
    ''' </summary>
    Public Sub SetNumberOfAnswers(ByVal targetNumberOfAnswers As NumberOfAnswersEnumeration)
        Try
            OnPropertyChanged("NumberOfAnswers", targetNumberOfAnswers)
        Catch ex As Exception
            ' The catch does not swallow the error. HandleException throws a new exception whose
            ' message is the declaring type and method name, here
            ' "PollingInfoSettings.SetNumberOfAnswers", with the original exception as
            ' InnerException.
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Public, unlike the raisers in PollingResultsSettings, so code outside the assembly can also
    ''' fire this event. A handler's exception comes back to the caller wrapped.
    ''' </summary>
    Public Sub RaiseOnNumberOfAnswersSelected(ByVal value As NumberOfAnswersEnumeration)
        Try
            RaiseEvent OnNumberOfAnswersSelected(value)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    Public Sub RaiseOnFlyAnswerSelect(ByVal enable As Boolean)
        Try
            RaiseEvent OnFlyAnswerSelecte(enable)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    Public Sub RaiseOnControlBarVisibilityChange(ByVal enable As Boolean)
        Try
            RaiseEvent OnControlBarVisibilityChanged(enable)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    Private Sub OnPropertyChanged(propertyName As String, propertyValue As Object)
        RaiseEvent PollingInfoSettingsPropertySet(propertyName, propertyValue)
    End Sub
    ''' <summary>
    ''' New on an enumeration yields its zero value, so the property starts at the enumeration's
    ''' zero value.
    ''' </summary>
    Private _numberOfAnswersSelected As NumberOfAnswersEnumeration = New NumberOfAnswersEnumeration
End Class

''' <summary>
''' Has no INotifyPropertyChanged. It only passes chart choices on through the Friend property-set
''' event and the three public selection events.
''' </summary>
Public Class PollingResultsSettings

    Friend Event PollingResultsSettingsPropertySet(ByVal propertyName As String, ByVal propertyValue As Object)
    Private Sub OnPropertyChanged(propertyName As String, propertyValue As Object)
        RaiseEvent PollingResultsSettingsPropertySet(propertyName, propertyValue)
    End Sub
    Public Event OnChartTypeSelected(ByVal ChartTypeSelected As ChartTypeEnumeration)
    Public Event OnChartLabelTypeSelected(ByVal ChartLabelTypeSelected As ChartLabelTypeEnumeration)
    Public Event OnChartValueTypeSelected(ByVal ChartValueTypeSelected As ChartValueTypeEnumeration)

    ''' <summary>
    ''' The three Set methods pass the names "ChartType", "ChartLabelType" and "ChartValueType" to
    ''' the Friend event, and assembly-side handlers must match these exact strings.
    ''' </summary>
    Public Sub SetChartType(ByVal targetChartType As ChartTypeEnumeration)
        Try
            OnPropertyChanged("ChartType", targetChartType)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    Public Sub SetChartLabelType(ByVal ChartLabelType As ChartLabelTypeEnumeration)
        Try
            OnPropertyChanged("ChartLabelType", ChartLabelType)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    Public Sub SetChartValueType(ByVal targetChartValueType As ChartValueTypeEnumeration)
        Try
            OnPropertyChanged("ChartValueType", targetChartValueType)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Friend, so only code in this assembly can fire the public selection events; outside
    ''' subscribers can listen but cannot trigger them.
    ''' </summary>
    Friend Sub RaiseOnChartTypeSelected(ByVal TargetChartType As ChartTypeEnumeration)
        Try
            RaiseEvent OnChartTypeSelected(TargetChartType)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    Friend Sub RaiseOnChartLabelTypeSelected(ByVal TargetChartLabelType As ChartLabelTypeEnumeration)
        Try
            RaiseEvent OnChartLabelTypeSelected(TargetChartLabelType)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub
    Friend Sub RaiseOnChartValueTypeSelected(ByVal TargetChartValue As ChartValueTypeEnumeration)
        Try
            RaiseEvent OnChartValueTypeSelected(TargetChartValue)
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

End Class
Public Class SlideSettings

End Class
Public Class TextMessageSettings

End Class
Public Class ColorScheme
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub NotifyPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Private _name As String = String.Empty
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so binders see a usable value before any
    ''' assignment.
    ''' </summary>
    Public Property Name As String
        Set(value As String)
            _name = value
            NotifyPropertyChanged("Name")
        End Set
        Get
            Return _name
        End Get
    End Property
    ''' <summary>
    ''' Assigning a new collection notifies "Colors", but adding or removing items inside it is
    ''' signaled only by the collection's own CollectionChanged event. The setter also accepts
    ''' Nothing.
    ''' </summary>
    Private _colors As ObservableCollection(Of Color) = New ObservableCollection(Of Color)
    Public Property Colors As ObservableCollection(Of Color)
        Set(value As ObservableCollection(Of Color))
            _colors = value
            NotifyPropertyChanged("Colors")
        End Set
        Get
            Return _colors
        End Get
    End Property
End Class
