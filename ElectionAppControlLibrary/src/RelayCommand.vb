Imports System.Windows.Input

Public Class RelayCommand
    Implements ICommand

    ''' <summary>
    ''' Runs on Execute with the command parameter passed straight through; if it is Nothing,
    ''' Execute does nothing.
    ''' </summary>
    Private execAction As Action(Of Object)
    ''' <summary>
    ''' Left Nothing by the one-argument constructor, which makes CanExecute return True for any
    ''' parameter.
    ''' </summary>
    Private canExecFunc As Func(Of Object, Boolean)

    Public Sub New(execAction As Action(Of Object))
        Me.execAction = execAction
    End Sub

    Public Sub New(execAction As Action(Of Object), canExecFunc As Func(Of Object, Boolean))
        Me.execAction = execAction
        Me.canExecFunc = canExecFunc
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        If canExecFunc IsNot Nothing Then
            ' The predicate gets the command parameter, and its result is returned as is.
            Return canExecFunc(parameter)
        Else
            Return True
        End If
    End Function

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        If execAction IsNot Nothing Then
            execAction(parameter)
        End If
    End Sub
End Class
