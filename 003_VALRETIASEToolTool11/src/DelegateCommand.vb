' ICommand that forwards Execute and CanExecute to delegates supplied at construction, letting WPF
' controls bind straight to code.
Imports System.Windows.Input

Public Class DelegateCommand
    Implements ICommand

    Private ReadOnly _canExecute As Predicate(Of Object)
    Private ReadOnly _execute As Action(Of Object)

    Public Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Sub New(ByVal execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
        Me._execute = execute
        Me._canExecute = canExecute
    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        ' Without a predicate the command is always executable.
        If Me._canExecute Is Nothing Then
            Return True
        End If
        Return Me._canExecute(parameter)
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        ' Runs the action without checking CanExecute first.
        Me._execute(parameter)
    End Sub

    ''' <summary>
    ''' Nothing raises CanExecuteChanged on its own; callers invoke this when the predicate's answer
    ''' may have changed, so bound controls query it again.
    ''' </summary>
    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub
End Class
