Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' A project: its details, the standard it is assessed against and its cases. Size, Created
    ''' and Modified describe the file at Path.
    ''' </summary>
    Public Class SRProject
        Inherits ModelBase

        ''' <summary>
        ''' Gives the models the calculator of a standard; the module sets it at start.
        ''' </summary>
        Public Shared Property RiskCalculatorService As Global.StrikeRisk.Modules.Core.Services.IRiskCalculatorService

        ''' <summary>
        ''' Owned case list. The handler hooked in the constructor keeps each case's SRProject and
        ''' UnprotectedCaseIndex in step with this collection.
        ''' </summary>
        Private ReadOnly _Cases As New ObservableCollection(Of SRCase)

        Public Sub New()
            AddHandler _Cases.CollectionChanged, AddressOf Cases_CollectionChanged
        End Sub

        Private _Name As String = ""
        Private _Path As String = ""
        Private _Standard As Integer
        Private _Client As String = ""
        Private _Address As String = ""
        Private _Ref As String = ""
        Private _CalculationRef As String = ""
        Private _CalculationNotes As String = ""
        Private _Author As String = ""

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                SetValue(_Name, value, "Name")
            End Set
        End Property

        Public Property Path As String
            Get
                Return _Path
            End Get
            Set(value As String)
                SetValue(_Path, value, "Path")
            End Set
        End Property

        Public Property Standard As Integer
            Get
                Return _Standard
            End Get
            Set(value As Integer)
                SetValue(_Standard, value, "Standard")
            End Set
        End Property

        Public Property Client As String
            Get
                Return _Client
            End Get
            Set(value As String)
                SetValue(_Client, value, "Client")
            End Set
        End Property

        Public Property Address As String
            Get
                Return _Address
            End Get
            Set(value As String)
                SetValue(_Address, value, "Address")
            End Set
        End Property

        Public Property Ref As String
            Get
                Return _Ref
            End Get
            Set(value As String)
                SetValue(_Ref, value, "Ref")
            End Set
        End Property

        Public Property CalculationRef As String
            Get
                Return _CalculationRef
            End Get
            Set(value As String)
                SetValue(_CalculationRef, value, "CalculationRef")
            End Set
        End Property

        Public Property CalculationNotes As String
            Get
                Return _CalculationNotes
            End Get
            Set(value As String)
                SetValue(_CalculationNotes, value, "CalculationNotes")
            End Set
        End Property

        Public Property Author As String
            Get
                Return _Author
            End Get
            Set(value As String)
                SetValue(_Author, value, "Author")
            End Set
        End Property
        ''' <summary>
        ''' Each case added is given this project; Index follows the position.
        ''' </summary>
        Public ReadOnly Property Cases As ObservableCollection(Of SRCase)
            Get
                Return _Cases
            End Get
        End Property

        Public ReadOnly Property Size As String
            Get
                If Not IO.File.Exists(_Path) Then Return ""
                ' This reads the file on disk at every call, so the value is not cached and raises
                ' no change notice. For example, a file of 1536 bytes gives 1536 / 1024 = 1.5,
                ' shown as "1.5 KB".
                Return Format(New IO.FileInfo(_Path).Length / 1024, "0.0") & " KB"
            End Get
        End Property

        Public ReadOnly Property Created As Nullable(Of Date)
            Get
                ' Nothing when no file exists at Path, for example before the project is first
                ' saved. Otherwise the creation time is read fresh from disk.
                If Not IO.File.Exists(_Path) Then Return Nothing
                Return IO.File.GetCreationTime(_Path)
            End Get
        End Property

        Public ReadOnly Property Modified As Nullable(Of Date)
            Get
                If Not IO.File.Exists(_Path) Then Return Nothing
                ' Like Created, this is read live from disk, and it changes only when the file is
                ' written.
                Return IO.File.GetLastWriteTime(_Path)
            End Get
        End Property

        Private Sub Cases_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing Then
                For Each c As SRCase In e.OldItems
                    ' A removed case loses its project only if it still points here and is no
                    ' longer in the list. A moved case, or one that also appears elsewhere in the
                    ' list, keeps it.
                    If c.SRProject Is Me AndAlso Not _Cases.Contains(c) Then c.SRProject = Nothing
                Next
            End If
            For Each c In _Cases
                ' Cases that were already present have their UnprotectedCaseIndex passed through
                ' SRCase.FollowIndex with this event and the new count. Cases added by this event
                ' keep the index they came with.
                If e.NewItems Is Nothing OrElse Not e.NewItems.Contains(c) Then c.UnprotectedCaseIndex = SRCase.FollowIndex(c.UnprotectedCaseIndex, e, _Cases.Count)
                ' Every case in the list is re-pointed at this project, not just the added ones.
                c.SRProject = Me
            Next
        End Sub

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' Only a change of Standard reaches the cases. Each case raises "Standard" itself so
            ' that anything bound to the case sees the new standard.
            If propertyName = "Standard" Then
                For Each c In _Cases
                    c.RaisePropertyChanged("Standard")
                Next
            End If
        End Sub

    End Class
End Namespace
