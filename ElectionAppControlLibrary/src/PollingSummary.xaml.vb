Imports System.Windows.Controls.Primitives
Public Class PollingSummary
    ''' <summary>
    ''' InitializeComponent builds the XAML content; initialize anything else after it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
