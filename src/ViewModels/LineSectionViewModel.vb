' Wraps one SRLineSection model for editing. Editable values are read from the model and written
' back through SetPropertyValue with the undo service, and change notification is raised only when
' that call returns True. Two lookup tables are chosen by the project's standard and supply the
' options for transformer presence and for type of service. Picking a row stores the row's index
' and value on the model, which is how Ct and Ca get their values. Model-side changes are
' forwarded with a "LineSection." prefix, and the caption prefix is localised once in the
' constructor.
Imports StrikeRisk.Infrastructure.Interfaces
Imports StrikeRisk.Resources
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.DAL
Imports Prism.Mvvm
Imports MonitoredUndo

Namespace ViewModels


Public Class LineSectionViewModel

    Inherits ViewModelBase

    Implements ILineSectionViewModel
    Implements ISupportsUndo

#Region "Private Member Declarations"

    Private ReadOnly _UndoService As IUndoService
    Private ReadOnly _ResourceManagerService As IResourceManagerService
    Private ReadOnly _SRDataRepository As ISRDataRepository
    ''' <summary>
    ''' The wrapped model: every property here reads from or writes to it, and its PropertyChanged
    ''' event is hooked in the constructor.
    ''' </summary>
    Private ReadOnly _SRLineSection As SRLineSection
    Private _IsSelected As Boolean
    Private ReadOnly _undoContext As IUndoContext
    Private ReadOnly _LineViewModel As ILineViewModel

#End Region

#Region "Public Constructors"

    ''' <summary>
    ''' The order matters. The model and repository must be stored before the tables are fetched,
    ''' because Standard walks the model's line, case and project chain, and GetSRTable needs the
    ''' repository. Selections are restored by indexing each table's rows with the index saved on
    ''' the model, so a section whose PresenceOfTransformer is 2 starts with row 2 selected. A table
    ''' that is Nothing leaves its selected item Nothing.
    ''' </summary>
    Public Sub New(ByVal SRLineSection As SRLineSection,
                   ByVal UndoService As IUndoService,
                   ByVal ResourceManagerService As IResourceManagerService,
                   ByVal SRDataRepository As ISRDataRepository)

        _SRLineSection = SRLineSection
        _UndoService = UndoService
        _SRDataRepository = SRDataRepository

        _ResourceManagerService = ResourceManagerService

        Addhandlers()
        InitaliseResourceStrings()

        _PresenceOfTransformerTable = _SRDataRepository.GetSRTable(Me.Standard, "PresenceOfTransformer")
        _TypeOfServiceToTheStructureTable = _SRDataRepository.GetSRTable(Me.Standard, "TypeOfServiceToTheStructure")

        If Not _PresenceOfTransformerTable Is Nothing Then
            _PresenceOfTransformerSelectedItem = _PresenceOfTransformerTable.SRTableRows(_SRLineSection.PresenceOfTransformer)
        End If

        If Not _TypeOfServiceToTheStructureTable Is Nothing Then
            _TypeOfServiceToTheStructureSelectedItem = _TypeOfServiceToTheStructureTable.SRTableRows(_SRLineSection.TypeOfServiceToTheStructure)
        End If

    End Sub

#End Region

#Region "ILineSectionViewModel Implementation"

    ''' <summary>
    ''' Any failure walking from the section up to its project yields standard 0, which the label
    ''' properties treat the same as standard 1.
    ''' </summary>
    Public ReadOnly Property Standard As Integer Implements ILineSectionViewModel.Standard
        Get
            Try
                Return _SRLineSection.SRLine.SRCase.SRProject.Standard
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public Property Identification As String Implements ILineSectionViewModel.Identification
        Get
            Return _SRLineSection.Identification
        End Get
        Set(value As String)
            ' Assigning a value equal to the current one raises nothing, because
            ' RaisePropertyChanged runs only when SetPropertyValue returns True.
            If _
                SetPropertyValue(Of String)(_SRLineSection.Identification,
                                     value,
                                     Function() Identification,
                                     _UndoService,
                                     False) Then
                RaisePropertyChanged(Function() Identification)
            End If
        End Set
    End Property

    Public Property IsSelected As Boolean Implements ILineSectionViewModel.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' Selection is view state only: it never reaches the model or the undo service, and an
            ' equal value raises nothing.
            If _IsSelected <> value Then
                _IsSelected = value
                RaisePropertyChanged("IsSelected")

            End If

        End Set
    End Property

    ''' <summary>
    ''' Has no setter here; TypeOfServiceToTheStructureSelectedItem writes it from the chosen row's
    ''' Value.
    ''' </summary>
    Public ReadOnly Property Ca As Double Implements ILineSectionViewModel.Ca
        Get
            Return _SRLineSection.Ca
        End Get
    End Property

    Public Property HeightOfLine As Double Implements ILineSectionViewModel.HeightOfLine
        Get
            Return _SRLineSection.HeightOfLine
        End Get
        Set(value As Double)
            If _
                SetPropertyValue(Of Double)(_SRLineSection.HeightOfLine,
                                     value,
                                     Function() HeightOfLine,
                                     _UndoService,
                                     False) Then
                RaisePropertyChanged(Function() HeightOfLine)
            End If
        End Set
    End Property

    Public Property LengthOfLine As Double Implements ILineSectionViewModel.LengthOfLine
        Get
            Return _SRLineSection.LengthOfLine
        End Get
        Set(value As Double)
            If _
                SetPropertyValue(Of Double)(_SRLineSection.LengthOfLine,
                                     value,
                                     Function() LengthOfLine,
                                     _UndoService,
                                     False) Then
                RaisePropertyChanged(Function() LengthOfLine)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no setter here; PresenceOfTransformerSelectedItem writes it from the chosen row's Value.
    ''' </summary>
    Public ReadOnly Property Ct As Double Implements ILineSectionViewModel.Ct
        Get
            Return _SRLineSection.Ct
        End Get
    End Property

    Friend ReadOnly Property SRLineSection As SRLineSection Implements ILineSectionViewModel.SRLineSection
        Get
            Return _SRLineSection
        End Get
    End Property

#End Region

#Region "Class Specific Properties and Methods & Shared Properties"

    ''' <summary>
    ''' Default caption prefix. It is replaced by the CoreStrings text when the resource lookup
    ''' succeeds, and it stays in place if the lookup throws.
    ''' </summary>
    Private LineSectionViewModel_Section As String = "Section"

    Private Sub InitaliseResourceStrings()

        Try
            LineSectionViewModel_Section = _ResourceManagerService.GetResourceString("CoreStrings", "LineSectionViewModel_Section")

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "ISupportUndo Implementation"

    ''' <summary>
    ''' Returns the undo service's token, so these edits share one undo history with any other view
    ''' model that returns the same token.
    ''' </summary>
    Public Function GetUndoRoot() As Object Implements MonitoredUndo.ISupportsUndo.GetUndoRoot
        Return _UndoService.UndoToken
    End Function

#End Region

#Region "Public Properties"

    Public ReadOnly Property Label_Ct As String Implements ILineSectionViewModel.Label_Ct
        Get
            ' Standards 0 and 1 show "Ct". Standard 0 is also the fallback when the project can't
            ' be reached. Any other standard, for example 2, shows "CT".
            Select Case Me.Standard
                Case 0, 1
                    Return "Ct"
                Case Else
                    Return "CT"
            End Select
        End Get
    End Property

    Public ReadOnly Property Label_Ca As String Implements ILineSectionViewModel.Label_Ca
        Get
            ' Same rule as Label_Ct: standards 0 and 1 show "Ca", and any other standard shows
            ' "CI".
            Select Case Me.Standard
                Case 0, 1
                    Return "Ca"
                Case Else
                    Return "CI"
            End Select
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements ILineSectionViewModel.Caption
        Get
            ' Len gives 0 for both an empty and a Nothing identification, so either one yields the
            ' short form. For example, SectionNo 3 with "North" gives "Section 3 - North", and
            ' with no identification gives "Section 3".
            If Len(_SRLineSection.Identification) > 0 Then
                Return LineSectionViewModel_Section & " " & _SRLineSection.SectionNo & " - " & _SRLineSection.Identification
            Else
                Return LineSectionViewModel_Section & " " & _SRLineSection.SectionNo
            End If
        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Sub Addhandlers()
        Try
            ' If attaching fails, the error is swallowed and model changes are simply not
            ' forwarded.
            AddHandler _SRLineSection.PropertyChanged, AddressOf SRLineSection_PropertyChanged

        Catch ex As Exception

        End Try

    End Sub

    Private Sub SRLineSection_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

        ' Model property names are passed on with a prefix, so a change to Ct is handed to
        ' RaiseDependentPropertyChangedEvents as "LineSection.Ct".
        RaiseDependentPropertyChangedEvents("LineSection." & e.PropertyName)

    End Sub

#End Region

#Region "Class Specific Properties & Shared Properties"

    Private _PresenceOfTransformerSelectedItem As SRTableRow
    Private _TypeOfServiceToTheStructureSelectedItem As SRTableRow

    Private ReadOnly _PresenceOfTransformerTable As SRTable
    Private ReadOnly _TypeOfServiceToTheStructureTable As SRTable

    Public Property PresenceOfTransformerSelectedItem As SRTableRow Implements ILineSectionViewModel.PresenceOfTransformerSelectedItem
        Get
            Return _PresenceOfTransformerSelectedItem
        End Get
        Set(value As SRTableRow)
            ' When the selection changes, the row's Index is saved as PresenceOfTransformer so the
            ' constructor can restore it later. The row's Value becomes the model's Ct. For
            ' example, a row with Index 1 and Value 0.2 stores 1 and sets Ct to 0.2.
            If _
                SetPropertyValue(_PresenceOfTransformerSelectedItem,
                                     value,
                                     Function() PresenceOfTransformerSelectedItem,
                                     _UndoService,
                                     False) Then
                _SRLineSection.PresenceOfTransformer = _PresenceOfTransformerSelectedItem.Index
                _SRLineSection.Ct = _PresenceOfTransformerSelectedItem.Value
                RaisePropertyChanged(Function() PresenceOfTransformerSelectedItem)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Nothing when the repository returned no table for the current standard.
    ''' </summary>
    Public ReadOnly Property PresenceOfTransformerTable As SRTable Implements ILineSectionViewModel.PresenceOfTransformerTable
        Get
            Return _PresenceOfTransformerTable
        End Get
    End Property

    Public Property TypeOfServiceToTheStructureSelectedItem As SRTableRow Implements ILineSectionViewModel.TypeOfServiceToTheStructureSelectedItem
        Get
            Return _TypeOfServiceToTheStructureSelectedItem
        End Get
        Set(value As SRTableRow)
            ' Mirrors the transformer selection: Index goes to TypeOfServiceToTheStructure and
            ' Value goes to the model's Ca.
            If _
                SetPropertyValue(_TypeOfServiceToTheStructureSelectedItem,
                                     value,
                                     Function() TypeOfServiceToTheStructureSelectedItem,
                                     _UndoService,
                                     False) Then
                _SRLineSection.TypeOfServiceToTheStructure = _TypeOfServiceToTheStructureSelectedItem.Index
                _SRLineSection.Ca = _TypeOfServiceToTheStructureSelectedItem.Value
                RaisePropertyChanged(Function() TypeOfServiceToTheStructureSelectedItem)
            End If

        End Set
    End Property

    Public ReadOnly Property TypeOfServiceToTheStructureTable As SRTable Implements ILineSectionViewModel.TypeOfServiceToTheStructureTable
        Get
            Return _TypeOfServiceToTheStructureTable
        End Get
    End Property

#End Region

End Class


End Namespace
