Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Prism.Events
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Events

Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' One undoable step: the recorded changes, undone last to first and redone first to last.
    ''' </summary>
    Public Class ChangeSet

        ''' <summary>
        ''' Kept in recording order. Undo walks it from the end, so later changes are reverted
        ''' before the earlier ones they may build on.
        ''' </summary>
        Public ReadOnly Property Changes As New List(Of Change)

    End Class

    ''' <summary>
    ''' One recorded change: the property (or collection) name and how to put it back and forward.
    ''' </summary>
    Public Class Change

        ''' <summary>
        ''' The actions are closures holding the target and the values, so a Change keeps those
        ''' objects alive while it sits on either stack.
        ''' </summary>
        Public Sub New(ByVal propertyName As String, ByVal undo As Action, ByVal redo As Action)
            Me.PropertyName = propertyName
            Me.Undo = undo
            Me.Redo = redo
        End Sub

        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Undo As Action
        Public ReadOnly Property Redo As Action

    End Class

    ''' <summary>
    ''' Undo and redo stacks of change sets. Changes arriving while undoing or redoing are the
    ''' replay itself and are not recorded. Batches nest; the outermost End closes the step. Every
    ''' recorded edit, and every undo and redo, publishes PropertyChangedEvent with the property
    ''' name, so that the summary and details refresh.
    ''' </summary>
    Public Class UndoService
        Implements IUndoService

        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _UndoToken As New Object
        Private ReadOnly _UndoStack As New Stack(Of ChangeSet)
        Private ReadOnly _RedoStack As New Stack(Of ChangeSet)
        ''' <summary>
        ''' Set only between the outermost BeginChangeSetBatch and its EndChangeSetBatch; it is
        ''' Nothing otherwise.
        ''' </summary>
        Private _CurrentChangeSet As ChangeSet
        Private _BatchDepth As Integer
        ''' <summary>
        ''' This flag and _BatchMessage are set only by the outermost Begin. Nested Begin calls just
        ''' raise the depth, and their arguments are ignored.
        ''' </summary>
        Private _ConsolidateChanges As Boolean
        Private _BatchMessage As Integer
        ''' <summary>
        ''' True only while Replay runs stored actions. The setters and collection edits those
        ''' actions trigger are therefore not recorded again, and CanUndo and CanRedo read False.
        ''' </summary>
        Private _IsUndoingOrRedoing As Boolean

        Public Event UndoStackChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IUndoService.UndoStackChanged
        Public Event RedoStackChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IUndoService.RedoStackChanged

        ''' <summary>
        ''' eventAggregator may be Nothing. Publish then does nothing, and only the stack events
        ''' report changes.
        ''' </summary>
        Public Sub New(ByVal eventAggregator As IEventAggregator)
            _EventAggregator = eventAggregator
        End Sub

        Public ReadOnly Property UndoToken As Object Implements IUndoService.UndoToken
            Get
                Return _UndoToken
            End Get
        End Property

        ''' <summary>
        ''' Returns the field itself, not a copy, so callers see every later push and pop.
        ''' </summary>
        Public ReadOnly Property UndoStack As Stack(Of ChangeSet) Implements IUndoService.UndoStack
            Get
                Return _UndoStack
            End Get
        End Property

        Public ReadOnly Property CanUndo As Boolean Implements IUndoService.CanUndo
            Get
                Return _UndoStack.Count > 0 AndAlso Not _IsUndoingOrRedoing
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean Implements IUndoService.CanRedo
            Get
                Return _RedoStack.Count > 0 AndAlso Not _IsUndoingOrRedoing
            End Get
        End Property

        Public ReadOnly Property IsInBatch As Boolean Implements IUndoService.IsInBatch
            Get
                Return _BatchDepth > 0
            End Get
        End Property

        Public ReadOnly Property IsUndoingOrRedoing As Boolean Implements IUndoService.IsUndoingOrRedoing
            Get
                Return _IsUndoingOrRedoing
            End Get
        End Property

        Public ReadOnly Property BatchMessage As Integer Implements IUndoService.BatchMessage
            Get
                Return _BatchMessage
            End Get
        End Property

        ''' <summary>
        ''' Example: Begin("a", True, 5) followed by Begin("b", False, 9) gives depth 2,
        ''' consolidation on and BatchMessage 5.
        ''' </summary>
        Public Sub BeginChangeSetBatch(ByVal description As String, ByVal consolidateChanges As Boolean, Optional ByVal batchMessage As Integer = 0) Implements IUndoService.BeginChangeSetBatch
            If _BatchDepth = 0 Then
                _CurrentChangeSet = New ChangeSet()
                _ConsolidateChanges = consolidateChanges
                _BatchMessage = batchMessage
            End If
            _BatchDepth += 1
        End Sub

        Public Sub EndChangeSetBatch() Implements IUndoService.EndChangeSetBatch
            ' An End without a matching Begin is ignored rather than driving the depth below zero.
            If _BatchDepth = 0 Then Return
            _BatchDepth -= 1
            If _BatchDepth > 0 Then Return
            ' An empty set is dropped, so a batch that changed nothing leaves the redo stack
            ' intact. Without consolidation every change was already pushed on its own, and this
            ' set stays empty.
            If _CurrentChangeSet.Changes.Count > 0 Then Push(_CurrentChangeSet)
            _CurrentChangeSet = Nothing
            _BatchMessage = 0
        End Sub

        ''' <summary>
        ''' Records a property about to change on instance; undo and redo set it back through the
        ''' property's own setter. The edit is published once instance reports the property changed.
        ''' </summary>
        Public Sub OnChanging(ByVal instance As Object, ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object) Implements IUndoService.OnChanging
            If _IsUndoingOrRedoing Then Return
            ' CallByName with CallType.Let assigns through the property's setter by late binding,
            ' so the property must be settable under exactly this name.
            AddChange(New Change(propertyName, Sub() CallByName(instance, propertyName, CallType.Let, oldValue),
                                 Sub() CallByName(instance, propertyName, CallType.Let, newValue)))
            ' instance must implement INotifyPropertyChanged, or DirectCast throws after the
            ' change has already been pushed.
            Dim notifier = DirectCast(instance, INotifyPropertyChanged)
            Dim handler As PropertyChangedEventHandler = Nothing
            handler = Sub(sender, e)
                          ' A null or empty name means all properties changed and counts as a
                          ' match. Any other name returns and leaves the handler attached.
                          If Not String.IsNullOrEmpty(e.PropertyName) AndAlso e.PropertyName <> propertyName Then Return
                          ' The handler detaches itself before publishing, so each recorded edit
                          ' publishes only once even if the property changes again.
                          RemoveHandler notifier.PropertyChanged, handler
                          Publish(propertyName)
                      End Sub
            AddHandler notifier.PropertyChanged, handler
        End Sub

        ''' <summary>
        ''' Records a change already made to collection; undo takes out the new items and puts the
        ''' old ones back at their positions, redo does the reverse.
        ''' </summary>
        Public Sub OnCollectionChanged(ByVal instance As Object, ByVal propertyName As String, ByVal collection As IList, ByVal e As NotifyCollectionChangedEventArgs) Implements IUndoService.OnCollectionChanged
            If _IsUndoingOrRedoing Then Return
            ' Example: adding X at index 3 gives NewItems [X], NewStartingIndex 3 and no OldItems,
            ' so undo is RemoveAt(3) and redo inserts X at 3. A move removes at the new index and
            ' reinserts at the old one.
            AddChange(New Change(propertyName, Sub() Replace(collection, e.NewItems, e.NewStartingIndex, e.OldItems, e.OldStartingIndex),
                                 Sub() Replace(collection, e.OldItems, e.OldStartingIndex, e.NewItems, e.NewStartingIndex)))
            ' Published at once, since the collection has already changed when this is called.
            Publish(propertyName)
        End Sub

        Public Sub Undo() Implements IUndoService.Undo
            If Not CanUndo Then Return
            Dim changeSet As ChangeSet = _UndoStack.Pop()
            ' Enumerable.Reverse yields a reversed sequence without touching the list.
            ' List.Reverse would reorder it in place, leaving Redo to replay in the wrong order.
            Replay(Enumerable.Reverse(changeSet.Changes).Select(Function(c) c.Undo))
            ' Pushing directly, rather than through Push, keeps the rest of the redo stack.
            _RedoStack.Push(changeSet)
            RaiseStackEvents()
            ' Published after the stacks have moved, so subscribers that query CanUndo or CanRedo
            ' see the new state.
            PublishReplayed(changeSet)
        End Sub

        Public Sub Redo() Implements IUndoService.Redo
            If Not CanRedo Then Return
            Dim changeSet As ChangeSet = _RedoStack.Pop()
            Replay(changeSet.Changes.Select(Function(c) c.Redo))
            _UndoStack.Push(changeSet)
            RaiseStackEvents()
            PublishReplayed(changeSet)
        End Sub

        ''' <summary>
        ''' Only the history goes. An open batch keeps its depth and pending set, and no
        ''' PropertyChangedEvent is published.
        ''' </summary>
        Public Sub Clear() Implements IUndoService.Clear
            _UndoStack.Clear()
            _RedoStack.Clear()
            RaiseStackEvents()
        End Sub

        Private Sub Replay(ByVal actions As IEnumerable(Of Action))
            _IsUndoingOrRedoing = True
            Try
                ' ToList gathers the actions before any of them runs. Finally clears the flag even
                ' if an action throws, so recording resumes afterwards.
                For Each action In actions.ToList()
                    action()
                Next
            Finally
                _IsUndoingOrRedoing = False
            End Try
        End Sub

        Private Sub AddChange(ByVal change As Change)
            ' Inside a batch without consolidation, each change still becomes its own undo step.
            If _BatchDepth > 0 AndAlso _ConsolidateChanges Then
                _CurrentChangeSet.Changes.Add(change)
            Else
                Dim changeSet As New ChangeSet()
                changeSet.Changes.Add(change)
                Push(changeSet)
            End If
        End Sub

        Private Sub Push(ByVal changeSet As ChangeSet)
            _UndoStack.Push(changeSet)
            ' A fresh edit empties the redo history, because redone changes would no longer apply
            ' to the new state.
            _RedoStack.Clear()
            RaiseStackEvents()
        End Sub

        Private Sub RaiseStackEvents()
            ' Both events fire on every stack change, whichever stack actually moved.
            RaiseEvent UndoStackChanged(Me, EventArgs.Empty)
            RaiseEvent RedoStackChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub PublishReplayed(ByVal changeSet As ChangeSet)
            ' Distinct makes a step that touched "Zones" three times publish "Zones" once.
            For Each propertyName In changeSet.Changes.Select(Function(c) c.PropertyName).Distinct().ToList()
                Publish(propertyName)
            Next
        End Sub

        Private Sub Publish(ByVal propertyName As String)
            _EventAggregator?.GetEvent(Of PropertyChangedEvent)().Publish(New PropertyChangedEventMessage(propertyName))
        End Sub

        Private Shared Sub Replace(ByVal collection As IList, ByVal removeItems As IList, ByVal removeIndex As Integer, ByVal insertItems As IList, ByVal insertIndex As Integer)
            If removeItems IsNot Nothing Then
                ' Each RemoveAt at the same index shifts the next item into place. Example: two
                ' items at index 1 remove what were indices 1 and 2.
                For Each item In removeItems
                    collection.RemoveAt(removeIndex)
                Next
            End If
            If insertItems IsNot Nothing Then
                ' Consecutive positions keep the inserted items in their original order.
                For i = 0 To insertItems.Count - 1
                    collection.Insert(insertIndex + i, insertItems(i))
                Next
            End If
        End Sub

    End Class

End Namespace
