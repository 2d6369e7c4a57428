' Wraps delegates as an ICommand: Execute forwards the parameter to the required action, and
' CanExecute asks the optional predicate.
Imports System.Windows.Input

Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _canExecute As Predicate(Of Object)
    Private ReadOnly _execute As Action(Of Object)

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        If execute Is Nothing Then

            ' Rejecting a null action here lets Execute call it without a check.
            Throw New ArgumentNullException("execute")

        End If

        _execute = execute
        _canExecute = canExecute

    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate the command is always executable.
        Return If(_canExecute Is Nothing, True, _canExecute(parameter))
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub

    Public Sub RaiseCanExecuteChanged()
        ' Only this call raises the event, so call it whenever state the predicate reads changes.
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

End Class
