' Code-behind that routes this control's button and checkbox events to a ModeratorViewModel read
' from DataContext, so DataContext must hold one before any handler or ShowControl runs, or the
' call fails. ShowControl hands the question to the view model, resets the select-all box and
' shows the control; cancel clears selections and then raises HidePopups, while invite-and-start
' raises HidePopups only.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports PollHubProxyForWPF
Imports CloudVoteAPIViewModels
Public Class ModeratorsControl:Inherits UserControl
    ''' <summary>
    ''' Carries no data; the host decides what to hide.
    ''' </summary>
    Event HidePopups()
  
    Public Sub CancelClosePopup_click(sender As Object, e As RoutedEventArgs)
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
        _ModeratorViewModel.UnselectAllModerators()
        RaiseEvent HidePopups()
    End Sub

    Public Sub InviteAndStart_Click(sender As Object, e As RoutedEventArgs)
    
        RaiseEvent HidePopups()
        
    End Sub

    Public Sub ShowControl(_QuestionViewModel As QuestionViewModel)
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
        _ModeratorViewModel.QuestionViewModel = _QuestionViewModel
        ' Reset here so a select-all state from an earlier showing does not carry over.
        CheckAll.IsChecked = False
        Visibility = Visibility.Visible
    End Sub

    Public Sub ModeratorsControl_Initilized()
        
 
    End Sub

    Public Sub ModeratorsControl_Loaded()
      
    End Sub

    Private Sub ModeratorEheckedEdit(sender As Object, e As RoutedEventArgs)
        
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
        _ModeratorViewModel.EnableBtn()
        
    End Sub
    Private Sub SelectAllModeratorChecked(sender As Object, e As RoutedEventArgs)
        
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
        _ModeratorViewModel.SelectAllModerators()
    
    End Sub
    Private Sub SelectAllModeratorUnchecked(sender As Object, e As RoutedEventArgs)
 
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
        _ModeratorViewModel.UnselectAllModerators()
       
    End Sub
    Private Sub TxbSearchModerator_TextChanged(sender As Object, e As RoutedEventArgs)
        Dim _ModeratorViewModel As ModeratorViewModel = DataContext
   
    End Sub
End Class
