' Stand-in for the Prism library, Prism.Commands (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Imports System.Windows.Input

Namespace Prism.Commands

    ''' <summary>
    ''' A command that runs the delegates it is given. Execute runs the action without asking
    ''' CanExecute first (WPF asks before it executes).
    ''' </summary>
    Public MustInherit Class DelegateCommandBase
        Implements ICommand, IActiveAware

        Private ReadOnly _ExecuteMethod As Action(Of Object)
        Private ReadOnly _CanExecuteMethod As Func(Of Object, Boolean)
        Private _IsActive As Boolean

        Protected Sub New(executeMethod As Action(Of Object), canExecuteMethod As Func(Of Object, Boolean))
            _ExecuteMethod = executeMethod
            _CanExecuteMethod = canExecuteMethod
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        Public Event IsActiveChanged As EventHandler Implements IActiveAware.IsActiveChanged

        Public Property IsActive As Boolean Implements IActiveAware.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                If _IsActive <> value Then
                    _IsActive = value
                    RaiseEvent IsActiveChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return _CanExecuteMethod(parameter)
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            _ExecuteMethod(parameter)
        End Sub

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' A command without a parameter.
    ''' </summary>
    Public Class DelegateCommand
        Inherits DelegateCommandBase

        Public Sub New(executeMethod As Action, Optional canExecuteMethod As Func(Of Boolean) = Nothing)
            MyBase.New(Sub(parameter) executeMethod(),
                       Function(parameter) canExecuteMethod Is Nothing OrElse canExecuteMethod())
        End Sub

    End Class

    ''' <summary>
    ''' A command whose parameter is cast to T before it reaches the action; the callers' can-execute
    ''' checks take no parameter.
    ''' </summary>
    Public Class DelegateCommand(Of T)
        Inherits DelegateCommandBase

        Public Sub New(executeMethod As Action(Of T), canExecuteMethod As Func(Of Boolean))
            MyBase.New(Sub(parameter) executeMethod(CType(parameter, T)),
                       Function(parameter) canExecuteMethod())
        End Sub

    End Class

End Namespace
