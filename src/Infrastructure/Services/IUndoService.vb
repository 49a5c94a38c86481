Imports System.Collections.Specialized

Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' The one undo history of the program. Editors record each change before (OnChanging) or
    ''' after (OnCollectionChanged) making it; changes made inside a batch undo and redo as one step.
    ''' </summary>
    Public Interface IUndoService

        Event UndoStackChanged(ByVal sender As Object, ByVal e As EventArgs)
        Event RedoStackChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>The root that every ISupportsUndo editor returns from GetUndoRoot.</summary>
        ReadOnly Property UndoToken As Object
        ReadOnly Property UndoStack As Stack(Of ChangeSet)
        ReadOnly Property CanUndo As Boolean
        ReadOnly Property CanRedo As Boolean
        ReadOnly Property IsInBatch As Boolean
        ReadOnly Property IsUndoingOrRedoing As Boolean
        ''' <summary>The message given to the outermost open batch (0 when none).</summary>
        ReadOnly Property BatchMessage As Integer

        Sub Undo()
        Sub Redo()
        Sub Clear()
        Sub OnChanging(ByVal instance As Object, ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
        Sub OnCollectionChanged(ByVal instance As Object, ByVal propertyName As String, ByVal collection As IList, ByVal e As NotifyCollectionChangedEventArgs)
        Sub BeginChangeSetBatch(ByVal description As String, ByVal consolidateChanges As Boolean, Optional ByVal batchMessage As Integer = 0)
        Sub EndChangeSetBatch()

    End Interface

    ''' <summary>
    ''' An undo context an editor may hold; the undo service is the only one in use.
    ''' </summary>
    Public Interface IUndoContext
    End Interface

End Namespace
