' Wraps a pair of delegates as a WPF ICommand: Execute forwards the parameter to the action, and
' CanExecute asks the optional predicate. Callers must call RaiseCanExecuteChanged themselves when
' the predicate's answer may have changed, because nothing here raises the event otherwise.
Imports System.Windows.Input
Imports LoggingLibrary
Imports CloudVotePathsLocator
Friend Class DelegateCommand
    Implements System.Windows.Input.ICommand

    Private ReadOnly _canExecute As Predicate(Of Object)
    Private ReadOnly _execute As Action(Of Object)

    Public Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        _execute = execute
        _canExecute = canExecute
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate the command is always enabled.
        Return If(_canExecute Is Nothing, True, _canExecute(parameter))
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub

    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub
End Class
