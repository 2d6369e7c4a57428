Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports AppModels
Partial Public Class GroupVoteSummaryPopup
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the controls declared in the XAML markup, so it must run before
    ''' any named element or handler is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Closing is left to GroupVoteSummaryViewModel.CloseSummary; with any other DataContext the
    ''' button does nothing.
    ''' </summary>
    Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs)
        ' An exception thrown by CloseSummary is caught here rather than leaving the click
        ' handler.
        Try
            Dim ViewModel As GroupVoteSummaryViewModel = TryCast(Me.DataContext, GroupVoteSummaryViewModel)
            If ViewModel IsNot Nothing Then
                ViewModel.CloseSummary()
            End If
        Catch ex As Exception
            ' The full exception text goes to the trace listeners, while the user sees only its
            ' message.
            System.Diagnostics.Trace.TraceError("GroupVoteSummaryPopup close failed: " & ex.ToString())
            MessageBox.Show(ex.Message, "Close", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
