''' <summary>
''' A busy ring; Dimmed shows it faint.
''' </summary>
Public Class LoadingCircle
    Inherits UserControl

    ''' <summary>
    ''' Defaults to False, so a new circle starts fully opaque; OnDimmedChanged runs only when the
    ''' value actually changes, which is why the constructor never sets Opacity itself.
    ''' </summary>
    Public Shared ReadOnly DimmedProperty As DependencyProperty = DependencyProperty.Register("Dimmed", GetType(Boolean), GetType(LoadingCircle), New PropertyMetadata(False, AddressOf OnDimmedChanged))

    Public Sub New()
        Content = New SpinnerArc
    End Sub

    Public Property Dimmed As Boolean
        Get
            Return CBool(GetValue(DimmedProperty))
        End Get
        Set(value As Boolean)
            SetValue(DimmedProperty, value)
        End Set
    End Property

    Private Shared Sub OnDimmedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim circle As LoadingCircle = CType(d, LoadingCircle)
        ' Dimmed gives 40% opacity and clearing it restores full opacity; either way this
        ' overwrites any Opacity set on the control directly.
        circle.Opacity = If(circle.Dimmed, 0.4, 1.0)
    End Sub

End Class
