Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The title strip of a panel (PreVote.xaml): a border showing its Header text.
''' </summary>
Public Class HeaderBorder
    Inherits Border

    ''' <summary>
    ''' Header defaults to an empty string, and every change, whether from code, a style or a
    ''' binding, runs OnHeaderChanged, which keeps the TextBlock in step.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register(
        "Header", GetType(String), GetType(HeaderBorder), New PropertyMetadata(String.Empty, AddressOf OnHeaderChanged))

    Private ReadOnly _HeaderText As New TextBlock With {.FontSize = 18, .Margin = New Thickness(10, 5, 10, 5), .VerticalAlignment = VerticalAlignment.Center}

    Public Sub New()
        ' The border's only child is this TextBlock, so setting Child elsewhere would drop the
        ' header text.
        Child = _HeaderText
    End Sub

    Public Property Header As String
        Get
            Return CStr(GetValue(HeaderProperty))
        End Get
        Set(value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Private Shared Sub OnHeaderChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' The callback copies the new value into the instance's TextBlock.
        DirectCast(d, HeaderBorder)._HeaderText.Text = CStr(e.NewValue)
    End Sub
End Class
