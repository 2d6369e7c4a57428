''' <summary>
''' The filters button of the setup control: the host shows it and is told when it is pressed.
''' </summary>
Public Class FiltersSettings

    Private ReadOnly _Owner As SlideShowSetupControl

    Public Event SetFilters()

    Public Sub New(owner As SlideShowSetupControl)
        _Owner = owner
    End Sub

    Public Property ShowFiltersButton As Boolean
        Get
            Return _Owner.ShowFiltersButton
        End Get
        Set(value As Boolean)
            _Owner.ShowFiltersButton = value
        End Set
    End Property

    Public Sub RaisesSetFiltersEvent()
        Try
            RaiseEvent SetFilters()
        Catch ex As Exception
            ExceptionHandler.HandleException(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

End Class
