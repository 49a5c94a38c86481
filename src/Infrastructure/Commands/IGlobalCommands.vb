Imports Prism.Commands

Namespace Global.StrikeRisk.Infrastructure.Commands

    ''' <summary>
    ''' The program-wide commands the menu binds to. View models register their own commands with
    ''' them; executing one runs the registered commands (only the active ones, except About and
    ''' Options, whose commands never change activity).
    ''' </summary>
    Public Interface IGlobalCommands
        ''' <summary>
        ''' Every member is a Prism CompositeCommand. A view model adds its own command with
        ''' RegisterCommand and removes it with UnregisterCommand, because the composite keeps a
        ''' reference to each registered command and keeps running it.
        ''' </summary>
        ReadOnly Property NewCommand As CompositeCommand
        ReadOnly Property OpenCommand As CompositeCommand
        ReadOnly Property CloseCommand As CompositeCommand
        ReadOnly Property SaveCommand As CompositeCommand
        ReadOnly Property SaveAsCommand As CompositeCommand
        ReadOnly Property ShutdownCommand As CompositeCommand
        ReadOnly Property UndoCommand As CompositeCommand
        ReadOnly Property RedoCommand As CompositeCommand
        ReadOnly Property AboutCommand As CompositeCommand
        ReadOnly Property OptionsCommand As CompositeCommand
        ReadOnly Property InsertCaseCommand As CompositeCommand
        ReadOnly Property RemoveCaseCommand As CompositeCommand
        ReadOnly Property DuplicateCaseCommand As CompositeCommand
        ReadOnly Property InsertStructureCommand As CompositeCommand
        ReadOnly Property RemoveStructureCommand As CompositeCommand
        ReadOnly Property InsertLineCommand As CompositeCommand
        ReadOnly Property RemoveLineCommand As CompositeCommand
        ReadOnly Property InsertLineSectionCommand As CompositeCommand
        ReadOnly Property RemoveLineSectionCommand As CompositeCommand
        ReadOnly Property InsertZoneCommand As CompositeCommand
        ReadOnly Property RemoveZoneCommand As CompositeCommand
    End Interface

    ''' <summary>
    ''' CoreModule registers this class as a singleton, so the program has one set of composites and
    ''' every view model registers with the same objects.
    ''' </summary>
    Public Class GlobalCommands
        Implements IGlobalCommands

        ''' <summary>
        ''' True turns on activity monitoring: a registered command that is IActiveAware runs, and
        ''' counts for CanExecute, only while its IsActive is True, while one that is not
        ''' IActiveAware always runs. For example, with two commands registered and only one active,
        ''' only that one runs. With nothing active or nothing registered, CanExecute is False and a
        ''' bound control is disabled.
        ''' </summary>
        Public ReadOnly Property NewCommand As New CompositeCommand(True) Implements IGlobalCommands.NewCommand
        Public ReadOnly Property OpenCommand As New CompositeCommand(True) Implements IGlobalCommands.OpenCommand
        Public ReadOnly Property CloseCommand As New CompositeCommand(True) Implements IGlobalCommands.CloseCommand
        Public ReadOnly Property SaveCommand As New CompositeCommand(True) Implements IGlobalCommands.SaveCommand
        Public ReadOnly Property SaveAsCommand As New CompositeCommand(True) Implements IGlobalCommands.SaveAsCommand
        Public ReadOnly Property ShutdownCommand As New CompositeCommand(True) Implements IGlobalCommands.ShutdownCommand
        ''' <summary>
        ''' Monitoring also listens to each registered command's IsActiveChanged and raises
        ''' CanExecuteChanged, so Undo, Redo and the others re-evaluate as soon as a registered
        ''' command's activity flips.
        ''' </summary>
        Public ReadOnly Property UndoCommand As New CompositeCommand(True) Implements IGlobalCommands.UndoCommand
        Public ReadOnly Property RedoCommand As New CompositeCommand(True) Implements IGlobalCommands.RedoCommand
        ''' <summary>
        ''' Without monitoring, every registered command runs regardless of IsActive, and CanExecute
        ''' is True only when at least one command is registered and every registered one can
        ''' execute.
        ''' </summary>
        Public ReadOnly Property AboutCommand As New CompositeCommand() Implements IGlobalCommands.AboutCommand
        Public ReadOnly Property OptionsCommand As New CompositeCommand() Implements IGlobalCommands.OptionsCommand
        ''' <summary>
        ''' The case commands, like the structure, line, line section and zone commands below, are
        ''' monitored, so inserting or removing acts only through the currently active registered
        ''' command, not through every registered one.
        ''' </summary>
        Public ReadOnly Property InsertCaseCommand As New CompositeCommand(True) Implements IGlobalCommands.InsertCaseCommand
        Public ReadOnly Property RemoveCaseCommand As New CompositeCommand(True) Implements IGlobalCommands.RemoveCaseCommand
        Public ReadOnly Property DuplicateCaseCommand As New CompositeCommand(True) Implements IGlobalCommands.DuplicateCaseCommand
        Public ReadOnly Property InsertStructureCommand As New CompositeCommand(True) Implements IGlobalCommands.InsertStructureCommand
        Public ReadOnly Property RemoveStructureCommand As New CompositeCommand(True) Implements IGlobalCommands.RemoveStructureCommand
        Public ReadOnly Property InsertLineCommand As New CompositeCommand(True) Implements IGlobalCommands.InsertLineCommand
        Public ReadOnly Property RemoveLineCommand As New CompositeCommand(True) Implements IGlobalCommands.RemoveLineCommand
        Public ReadOnly Property InsertLineSectionCommand As New CompositeCommand(True) Implements IGlobalCommands.InsertLineSectionCommand
        Public ReadOnly Property RemoveLineSectionCommand As New CompositeCommand(True) Implements IGlobalCommands.RemoveLineSectionCommand
        Public ReadOnly Property InsertZoneCommand As New CompositeCommand(True) Implements IGlobalCommands.InsertZoneCommand
        Public ReadOnly Property RemoveZoneCommand As New CompositeCommand(True) Implements IGlobalCommands.RemoveZoneCommand
    End Class

End Namespace
