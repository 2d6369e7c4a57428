Partial Public Class MainLayout

    ''' <summary>
    ''' Loads MainLayout.xaml. MainLayout.xaml.vb and MainLayout.ComponentConnector.xaml.vb hold the rest of what the
    ''' markup compiler makes from it (the element fields and Connect).
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(),
     System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As New System.Uri("/ElectionAppControlLibrary;component/mainlayout.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
