''' <summary>
''' Shared brushes that both ResponseState setters copy by reference: transparent for no response
''' and fixed hex colours for yes, no and abstain. The fields are public and writable, so
''' reassigning one affects only objects whose ResponseState is set afterwards.
''' </summary>
Public Class VoteColorsViewModel

    Public Shared DidNotVoteSolidColorBrush As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Transparent)
    Public Shared YesSolidColorBrush As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#008000"), System.Windows.Media.Color))
    Public Shared NoSolidColorBrush As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#AA0000"), System.Windows.Media.Color))
    Public Shared AbstainSolidColorBrush As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#FFFF00"), System.Windows.Media.Color))

End Class
