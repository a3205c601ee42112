' Stand-in for Prism's DelegateCommand(Of T) (Prism is not served here): a small working replacement.
Imports System.Windows.Input

Namespace Microsoft.Practices.Prism.Commands
    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly m_Execute As Action(Of T)
        Private ReadOnly m_CanExecute As Func(Of T, Boolean)

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' A Nothing canExecute makes CanExecute always True here, whereas Prism's constructor
        ''' throws ArgumentNullException for a Nothing delegate.
        ''' </summary>
        Public Sub New(execute As Action(Of T), canExecute As Func(Of T, Boolean))
            m_Execute = execute
            m_CanExecute = canExecute
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return m_CanExecute Is Nothing OrElse m_CanExecute(CType(parameter, T))
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            m_Execute(CType(parameter, T))
        End Sub

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
