Imports System.ComponentModel
Imports System.Linq.Expressions
Imports StrikeRisk.Infrastructure.Services

Namespace Global.StrikeRisk.Infrastructure.BaseClasses

    ''' <summary>
    ''' Base of the models and view models: change notification, setting a value with its undo
    ''' record, and re-raising the properties marked DependsUpon or CaseDependsUpon a changed name
    ''' (or named as its last part).
    ''' </summary>
    Public MustInherit Class ModelBase
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Marks a property that changes with the named source, for example "SRCase.R1Tolerable".
        ''' RaiseDependentPropertyChangedEvents with that name raises PropertyChanged for it.
        ''' </summary>
        <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
        Public Class DependsUponAttribute
            Inherits Attribute

            Private ReadOnly _Name As String

            Public Sub New(ByVal name As String)
                _Name = name
            End Sub

            Public ReadOnly Property Name As String
                Get
                    Return _Name
                End Get
            End Property

            Public Overridable Function Matches(ByVal changedName As String) As Boolean
                Return _Name = changedName
            End Function
        End Class

        ''' <summary>
        ''' A dependency on a member of the case ("SRCase.Standard"): raised when that member
        ''' changes and also when the case itself ("SRCase") is replaced.
        ''' </summary>
        <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
        Public Class CaseDependsUponAttribute
            Inherits DependsUponAttribute

            Public Sub New(ByVal name As String)
                MyBase.New(name)
            End Sub

            Public Overrides Function Matches(ByVal changedName As String) As Boolean
                Return MyBase.Matches(changedName) OrElse Name.StartsWith(changedName & ".")
            End Function
        End Class

        Private Shared ReadOnly _Dependencies As New Dictionary(Of Type, List(Of KeyValuePair(Of DependsUponAttribute, String)))

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Sub RaisePropertyChanged(Of T)(ByVal propertyExpression As Expression(Of Func(Of T)))
            RaisePropertyChanged(GetPropertyName(propertyExpression))
        End Sub

        ''' <summary>
        ''' Stores a model's own value when it differs and tells of the change; OnValueChanged then
        ''' tells of what follows from it.
        ''' </summary>
        Protected Sub SetValue(Of T)(ByRef field As T, ByVal value As T, ByVal propertyName As String)
            If Equals(field, value) Then Return
            field = value
            RaisePropertyChanged(propertyName)
            OnValueChanged(propertyName)
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal propertyName As String)
        End Sub

        ''' <summary>
        ''' Stores value in field when it differs, after telling the undo service the old and new
        ''' value under the property's name. With extendBatch a change-set batch is begun first;
        ''' the caller ends it (EndChangeSetBatch) once its dependent writes are done.
        ''' Returns False, and does nothing, when the value is unchanged.
        ''' </summary>
        Public Function SetPropertyValue(Of T)(ByRef field As T, ByVal value As T, ByVal propertyExpression As Expression(Of Func(Of T)),
                                               ByVal undoService As IUndoService, Optional ByVal extendBatch As Boolean = False) As Boolean
            If Equals(field, value) Then Return False
            Dim propertyName As String = GetPropertyName(propertyExpression)
            If undoService IsNot Nothing Then
                If extendBatch Then undoService.BeginChangeSetBatch(propertyName, True)
                undoService.OnChanging(Me, propertyName, field, value)
            End If
            field = value
            Return True
        End Function

        ''' <summary>
        ''' Every property depends on the model property of its own name: a change forwarded as
        ''' "Zone.hZ1" (whatever the prefix) raises hZ1, which reads that model property.
        ''' </summary>
        Private Class SameNameDependency
            Inherits DependsUponAttribute

            Public Sub New(ByVal name As String)
                MyBase.New(name)
            End Sub

            Public Overrides Function Matches(ByVal changedName As String) As Boolean
                Return changedName.EndsWith("." & Name, StringComparison.Ordinal)
            End Function
        End Class

        ''' <summary>
        ''' Raises PropertyChanged for every property whose DependsUpon or CaseDependsUpon
        ''' attribute matches changedName, and for the property named as the last part of a
        ''' qualified changedName.
        ''' </summary>
        Public Sub RaiseDependentPropertyChangedEvents(ByVal changedName As String)
            Dim dependencies As List(Of KeyValuePair(Of DependsUponAttribute, String)) = Nothing
            SyncLock _Dependencies
                If Not _Dependencies.TryGetValue(Me.GetType(), dependencies) Then
                    dependencies = (From p In Me.GetType().GetProperties()
                                    From a In p.GetCustomAttributes(GetType(DependsUponAttribute), True).Cast(Of DependsUponAttribute)().Concat({New SameNameDependency(p.Name)})
                                    Select New KeyValuePair(Of DependsUponAttribute, String)(a, p.Name)).ToList()
                    _Dependencies(Me.GetType()) = dependencies
                End If
            End SyncLock
            For Each propertyName In (From d In dependencies Where d.Key.Matches(changedName) Select d.Value).Distinct().ToList()
                RaisePropertyChanged(propertyName)
            Next
        End Sub

        Protected Shared Function GetPropertyName(ByVal propertyExpression As LambdaExpression) As String
            Dim body As Expression = propertyExpression.Body
            If TypeOf body Is UnaryExpression Then body = CType(body, UnaryExpression).Operand
            Return CType(body, MemberExpression).Member.Name
        End Function

    End Class

End Namespace
