''' <summary>
''' The outcome of a long task: a busy ring while IsLoading, then a tick for IsSuccess or a cross
''' for IsError.
''' </summary>
Public Class LoadingSpinner
    Inherits UserControl

    ''' <summary>
    ''' All three properties share OnStateChanged, so a change to any one of them recomputes the
    ''' visibility of all three children; each defaults to False.
    ''' </summary>
    Public Shared ReadOnly IsLoadingProperty As DependencyProperty = DependencyProperty.Register("IsLoading", GetType(Boolean), GetType(LoadingSpinner), New PropertyMetadata(False, AddressOf OnStateChanged))
    Public Shared ReadOnly IsSuccessProperty As DependencyProperty = DependencyProperty.Register("IsSuccess", GetType(Boolean), GetType(LoadingSpinner), New PropertyMetadata(False, AddressOf OnStateChanged))
    Public Shared ReadOnly IsErrorProperty As DependencyProperty = DependencyProperty.Register("IsError", GetType(Boolean), GetType(LoadingSpinner), New PropertyMetadata(False, AddressOf OnStateChanged))

    ''' <summary>
    ''' The ring and the two marks sit stacked in the same Grid cell, and ShowState alone decides
    ''' which of them are visible.
    ''' </summary>
    Private ReadOnly _Arc As New SpinnerArc
    Private ReadOnly _SuccessMark As New TextBlock With {.Text = ChrW(&H2714), .FontSize = 32, .Foreground = Brushes.Green, .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}
    Private ReadOnly _ErrorMark As New TextBlock With {.Text = ChrW(&H2716), .FontSize = 32, .Foreground = Brushes.Red, .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}

    Public Sub New()
        Dim layout As New Grid
        layout.Children.Add(_Arc)
        layout.Children.Add(_SuccessMark)
        layout.Children.Add(_ErrorMark)
        Content = layout
        ' Property callbacks don't run for default values, so without this call the ring and both
        ' marks would start visible; with every flag False, all three collapse.
        ShowState()
    End Sub

    Public Property IsLoading As Boolean
        Get
            Return CBool(GetValue(IsLoadingProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsLoadingProperty, value)
        End Set
    End Property

    Public Property IsSuccess As Boolean
        Get
            Return CBool(GetValue(IsSuccessProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsSuccessProperty, value)
        End Set
    End Property

    Public Property IsError As Boolean
        Get
            Return CBool(GetValue(IsErrorProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsErrorProperty, value)
        End Set
    End Property

    Private Shared Sub OnStateChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, LoadingSpinner).ShowState()
    End Sub

    ''' <summary>
    ''' IsLoading wins: while it is True only the ring shows, whatever the other two flags say. Once
    ''' it is False the tick follows IsSuccess and the cross follows IsError independently, so both
    ''' True shows both marks overlaid and both False shows nothing. Example: IsLoading False,
    ''' IsSuccess True, IsError False collapses the ring and the cross and shows the tick.
    ''' </summary>
    Private Sub ShowState()
        ' Collapsing the ring also stops its rotation, because SpinnerArc starts and stops its
        ' animation from IsVisibleChanged.
        _Arc.Visibility = If(IsLoading, Visibility.Visible, Visibility.Collapsed)
        _SuccessMark.Visibility = If(Not IsLoading AndAlso IsSuccess, Visibility.Visible, Visibility.Collapsed)
        _ErrorMark.Visibility = If(Not IsLoading AndAlso IsError, Visibility.Visible, Visibility.Collapsed)
    End Sub

End Class
