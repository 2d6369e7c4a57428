Imports System.Windows
Imports System.Windows.Controls

' The TextBox settings that the markup sets on a TxbPlaceholder (QuestionsControl.xaml); each goes to
' the inner TxtBox.
Partial Public Class TxbPlaceholder

  Public Property AcceptsReturn As Boolean
    Get
      Return TxtBox.AcceptsReturn
    End Get
    Set(value As Boolean)
      TxtBox.AcceptsReturn = value
    End Set
  End Property

  Public Property MinLines As Integer
    Get
      Return TxtBox.MinLines
    End Get
    Set(value As Integer)
      TxtBox.MinLines = value
    End Set
  End Property

  Public Property TextWrapping As TextWrapping
    Get
      Return TxtBox.TextWrapping
    End Get
    Set(value As TextWrapping)
      TxtBox.TextWrapping = value
    End Set
  End Property
End Class
