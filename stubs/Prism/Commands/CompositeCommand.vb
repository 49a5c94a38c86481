' Stand-in for the Prism library, Prism.Commands (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Imports System.Windows.Input

Namespace Prism.Commands

    ''' <summary>
    ''' A command that runs the commands registered with it. When it monitors command activity,
    ''' only registered commands that are IActiveAware and active take part; the others are left out.
    ''' It can execute when at least one command takes part and every one that does can execute.
    ''' </summary>
    Public Class CompositeCommand
        Implements ICommand

        Private ReadOnly _RegisteredCommands As New List(Of ICommand)
        Private ReadOnly _MonitorCommandActivity As Boolean

        Public Sub New(Optional monitorCommandActivity As Boolean = False)
            _MonitorCommandActivity = monitorCommandActivity
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub RegisterCommand(command As ICommand)
            If _RegisteredCommands.Contains(command) Then Return
            _RegisteredCommands.Add(command)
            AddHandler command.CanExecuteChanged, AddressOf OnRegisteredCommandChanged
            Dim activeAware = TryCast(command, IActiveAware)
            If _MonitorCommandActivity AndAlso activeAware IsNot Nothing Then
                AddHandler activeAware.IsActiveChanged, AddressOf OnRegisteredCommandChanged
            End If
            RaiseCanExecuteChanged()
        End Sub

        Public Sub UnregisterCommand(command As ICommand)
            If Not _RegisteredCommands.Remove(command) Then Return
            RemoveHandler command.CanExecuteChanged, AddressOf OnRegisteredCommandChanged
            Dim activeAware = TryCast(command, IActiveAware)
            If activeAware IsNot Nothing Then RemoveHandler activeAware.IsActiveChanged, AddressOf OnRegisteredCommandChanged
            RaiseCanExecuteChanged()
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Dim taking = TakingPart()
            Return taking.Count > 0 AndAlso taking.All(Function(command) command.CanExecute(parameter))
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            For Each registered In TakingPart()
                registered.Execute(parameter)
            Next
        End Sub

        Private Function TakingPart() As List(Of ICommand)
            Return _RegisteredCommands.Where(Function(command) Not _MonitorCommandActivity OrElse
                                                 TypeOf command IsNot IActiveAware OrElse
                                                 DirectCast(command, IActiveAware).IsActive).ToList()
        End Function

        Private Sub OnRegisteredCommandChanged(sender As Object, e As EventArgs)
            RaiseCanExecuteChanged()
        End Sub

        Private Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
