'''<summary>
'''ScoreEraser
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ScoreEraser
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''MyScoreEraser Name Field
    '''</summary>
    Friend WithEvents MyScoreEraser As Global.ScoringControlsLibrary.ScoreEraser
    
    '''<summary>
    '''MainControlGrid Name Field
    '''</summary>
    Friend WithEvents MainControlGrid As System.Windows.Controls.Grid
    
    '''<summary>
    '''TeamListGrid Name Field
    '''</summary>
    Friend WithEvents TeamListGrid As System.Windows.Controls.Grid
    
    '''<summary>
    '''TeamNameColumn Name Field
    '''</summary>
    Friend WithEvents TeamNameColumn As System.Windows.Controls.ColumnDefinition
    
    '''<summary>
    '''Team1RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team1RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team2RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team2RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team3RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team3RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team4RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team4RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team5RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team5RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team6RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team6RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team7RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team7RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team8RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team8RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team9RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team9RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''Team10RowDefinition Name Field
    '''</summary>
    Friend WithEvents Team10RowDefinition As System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''TeamName1BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName1BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName2BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName2BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName3BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName3BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName4BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName4BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName5BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName5BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName6BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName6BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName7BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName7BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName8BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName8BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName9BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName9BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''TeamName10BlurEffect Name Field
    '''</summary>
    Friend WithEvents TeamName10BlurEffect As System.Windows.Media.Effects.BlurEffect
    
    '''<summary>
    '''SpriteGrid Name Field
    '''</summary>
    Friend WithEvents SpriteGrid As System.Windows.Controls.Grid
    
    '''<summary>
    '''SpriteGridTranslateTransform Name Field
    '''</summary>
    Friend WithEvents SpriteGridTranslateTransform As System.Windows.Media.TranslateTransform
    
    '''<summary>
    '''ErasingSpriteImage Name Field
    '''</summary>
    Friend WithEvents ErasingSpriteImage As System.Windows.Controls.Image
    
    '''<summary>
    '''HiddenAnimationTextBlock Name Field
    '''</summary>
    Friend WithEvents HiddenAnimationTextBlock As System.Windows.Controls.TextBlock
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/ScoringControlsLibrary;component/scoreeraser.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.MyScoreEraser = CType(target,Global.ScoringControlsLibrary.ScoreEraser)
            Return
        End If
        If (connectionId = 2) Then
            Me.MainControlGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.TeamListGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.TeamNameColumn = CType(target,System.Windows.Controls.ColumnDefinition)
            Return
        End If
        If (connectionId = 5) Then
            Me.Team1RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 6) Then
            Me.Team2RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 7) Then
            Me.Team3RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 8) Then
            Me.Team4RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 9) Then
            Me.Team5RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 10) Then
            Me.Team6RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 11) Then
            Me.Team7RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 12) Then
            Me.Team8RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 13) Then
            Me.Team9RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 14) Then
            Me.Team10RowDefinition = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 15) Then
            Me.TeamName1BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 16) Then
            Me.TeamName2BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 17) Then
            Me.TeamName3BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 18) Then
            Me.TeamName4BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 19) Then
            Me.TeamName5BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 20) Then
            Me.TeamName6BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 21) Then
            Me.TeamName7BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 22) Then
            Me.TeamName8BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 23) Then
            Me.TeamName9BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 24) Then
            Me.TeamName10BlurEffect = CType(target,System.Windows.Media.Effects.BlurEffect)
            Return
        End If
        If (connectionId = 25) Then
            Me.SpriteGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 26) Then
            Me.SpriteGridTranslateTransform = CType(target,System.Windows.Media.TranslateTransform)
            Return
        End If
        If (connectionId = 27) Then
            Me.ErasingSpriteImage = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 28) Then
            Me.HiddenAnimationTextBlock = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
