Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Threading.Tasks

Namespace Global.StrikeRisk.Infrastructure.BaseClasses

    ''' <summary>
    ''' Base of the view models: ModelBase plus the activity flag that the regions and the
    ''' composite commands follow, and validation against the DataAnnotations on the view model,
    ''' reported through INotifyDataErrorInfo.
    ''' </summary>
    Public MustInherit Class ViewModelBase
        Inherits ModelBase
        Implements Prism.IActiveAware, INotifyDataErrorInfo

        Private _IsActive As Boolean
        Private ReadOnly _Errors As New Dictionary(Of String, List(Of String))

        Public Event IsActiveChanged As EventHandler Implements Prism.IActiveAware.IsActiveChanged

        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

        Public Overridable Property IsActive As Boolean Implements Prism.IActiveAware.IsActive
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean)
                If _IsActive <> value Then
                    _IsActive = value
                    RaiseEvent IsActiveChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
            Get
                Return _Errors.Count > 0
            End Get
        End Property

        Public Function GetErrors(ByVal propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
            If String.IsNullOrEmpty(propertyName) Then Return _Errors.Values.SelectMany(Function(e) e).ToList()
            Dim errors As List(Of String) = Nothing
            _Errors.TryGetValue(propertyName, errors)
            Return errors
        End Function

        ''' <summary>
        ''' Checks every property carrying validation attributes (StringLength, Range, Required,
        ''' CustomValidation) and replaces the errors, raising ErrorsChanged for each property whose
        ''' errors came or went. The check runs at once; the returned task is complete.
        ''' </summary>
        Public Function ValidateAsync() As Task
            Dim results As New List(Of ValidationResult)
            Try
                Validator.TryValidateObject(Me, New ValidationContext(Me), results, True)
            Catch ex As Exception
            End Try
            Dim changed As New HashSet(Of String)(_Errors.Keys)
            _Errors.Clear()
            For Each result In results
                For Each memberName In If(result.MemberNames.Any(), result.MemberNames, {String.Empty})
                    If Not _Errors.ContainsKey(memberName) Then _Errors(memberName) = New List(Of String)
                    _Errors(memberName).Add(result.ErrorMessage)
                    changed.Add(memberName)
                Next
            Next
            For Each memberName In changed
                RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(memberName))
            Next
            Return Task.FromResult(HasErrors)
        End Function

    End Class

End Namespace
