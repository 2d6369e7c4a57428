Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

''' <summary>
''' The turning ring that the spinners show.
''' </summary>
Friend Class SpinnerArc
    Inherits Grid

    ''' <summary>
    ''' A single transform serves as the ring's RenderTransform, so animating its Angle turns the
    ''' whole ellipse.
    ''' </summary>
    Private ReadOnly _Rotation As New RotateTransform

    Public Sub New()
        ' The dash pattern, in multiples of the stroke thickness (6 drawn, 3 gap), is what makes
        ' the turning visible on a round shape; the centre origin makes it spin in place.
        Dim ring As New Ellipse With {.Stroke = Brushes.SteelBlue, .StrokeThickness = 6, .StrokeDashArray = New DoubleCollection From {6, 3},
                                      .RenderTransformOrigin = New Point(0.5, 0.5), .RenderTransform = _Rotation, .MinWidth = 24, .MinHeight = 24}
        Children.Add(ring)
        ' IsVisible is True only while the ring and all its ancestors are shown in a visual tree,
        ' so the animation runs only while the ring can be seen.
        AddHandler IsVisibleChanged, Sub() Turn(IsVisible)
    End Sub

    Private Sub Turn(turning As Boolean)
        If turning Then
            _Rotation.BeginAnimation(RotateTransform.AngleProperty,
                                     New DoubleAnimation(0, 360, New Duration(TimeSpan.FromSeconds(1))) With {.RepeatBehavior = RepeatBehavior.Forever})
        Else
            ' Passing Nothing removes the animation, so Angle falls back to its base value of 0.
            _Rotation.BeginAnimation(RotateTransform.AngleProperty, Nothing)
        End If
    End Sub

End Class
