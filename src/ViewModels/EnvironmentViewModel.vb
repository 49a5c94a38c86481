' Exposes the environment inputs of one SRCase to a view: the flash density and its input mode,
' Rho, CE, Ng and the service line density. Every value is read from and written to the case
' object itself, with no copy kept here. Most setters go through SetPropertyValue with the undo
' service, and they raise change notifications for dependent values such as Ng. Both lookup tables
' come from the data repository and are keyed by the project's Standard. Picking a service line
' density row also copies that row's value into CE.
Imports Prism.Events
Imports StrikeRisk.BusinessObjects.Models
Imports Prism.Commands
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Resources
Imports StrikeRisk.Infrastructure
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.DAL
Imports StrikeRisk.Resources.Enums
Imports StrikeRisk.Infrastructure.EventMessages
Imports MonitoredUndo
Imports StrikeRisk.Resources.Classes

Namespace ViewModels
    Public Class EnvironmentViewModel
        Inherits ViewModelBase
        Implements IEnvironmentViewModel, ISupportsUndo


#Region "Private Fields"
        Private ReadOnly _SRCase As SRCase, _UndoService As IUndoService
        Private ReadOnly _SRDataRepository As ISRDataRepository
        Private _IsSelected As Boolean
        Private ReadOnly _FlashDensityInputModeTable As SRTable
        Private _FlashDensityInputModeSelectedItem As SRTableRow
        Private _ServiceLineDensitySelectedItem As SRTableRow

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Written straight to the case and not recorded by the undo service. The mode also sets
        ''' how FlashDensity rounds and which step FlashDensityIncrement returns.
        ''' </summary>
        Public Property FlashDensityInputMode As Integer
            Get
                Return _SRCase.FlashDensityInputMode
            End Get
            Set(value As Integer)
                _SRCase.FlashDensityInputMode = value

                RaisePropertyChanged(Function() FlashDensityInputMode)
                ' Ng is read from the case, so it is announced again to make the view reread it.
                RaisePropertyChanged(Function() Ng)
            End Set
        End Property

        '///<inheritdoc />
        Public Property FlashDensity As Double Implements IEnvironmentViewModel.FlashDensity
            Get

                Return _SRCase.FlashDensity
            End Get
            Set(value As Double)

                ' Snaps the entered value to the mode's grain before storing it. In mode 0, 0.234
                ' rounds to 0.23, which is above 0.1, so it becomes Ceiling(2.3)/10 = 0.3; 0.054
                ' becomes 0.05 and stays there. In mode 1, 2.34 becomes 2.3 and then 3, while 0.84
                ' stays 0.8. Any other mode stores the value unrounded.
                Select Case FlashDensityInputMode
                    Case 0

                        value = Math.Round(value, 2, MidpointRounding.AwayFromZero)

                        If (value > 0.1) Then
                            value = Math.Ceiling(value * 10) / 10
                        End If

                    Case 1
                        value = Math.Round(value, 1, MidpointRounding.AwayFromZero)

                        If (value > 1) Then
                            value = Math.Ceiling(value)
                        End If
                End Select


                ' Notifications fire only when SetPropertyValue reports an actual change, so
                ' setting a value that rounds to the stored one raises nothing.
                If SetPropertyValue(_SRCase.FlashDensity, value, Function() FlashDensity, _UndoService) Then
                    RaisePropertyChanged(Function() FlashDensity)
                    RaisePropertyChanged(Function() Ng)
                End If
            End Set
        End Property

        Public Property Rho As Double Implements IEnvironmentViewModel.Rho
            Get
                Return _SRCase.Rho
            End Get
            Set(value As Double)
                If SetPropertyValue(_SRCase.Rho, value, Function() Rho, _UndoService) Then
                    RaisePropertyChanged(Function() Rho)
                End If
            End Set
        End Property

        Public Property IsSelected() As Boolean Implements IEnvironmentViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
            End Set
        End Property

        ''' <summary>
        ''' Ng cannot be edited from here: the setter drops the value, and the getter always shows
        ''' the case's own Ng.
        ''' </summary>
        Public Property Ng() As Double Implements IEnvironmentViewModel.Ng
            Get
                Return _SRCase.Ng
            End Get
            Set(value As Double)
                '' Ng is not editable currently
            End Set
        End Property

        ''' <summary>
        ''' Hands MonitoredUndo the undo service's token as the root, so changes recorded here go
        ''' under the same root as the rest of the service's changes.
        ''' </summary>
        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            Return Me._UndoService.UndoToken
        End Function

        ''' <summary>
        ''' Matches the spinner step to the rounding grain in the FlashDensity setter. In mode 0 the
        ''' step is 0.01 up to and including 0.1, then 0.1. In mode 1 the step is 0.1 up to and
        ''' including 1, then 1.
        ''' </summary>
        Public ReadOnly Property FlashDensityIncrement As Double Implements IEnvironmentViewModel.FlashDensityIncrement
            Get
                Select Case FlashDensityInputMode
                    Case 0
                        If (FlashDensity <= 0.1) Then
                            Return 0.01

                        Else
                            Return 0.1

                        End If
                    Case 1
                        If (FlashDensity <= 1) Then
                            Return 0.1

                        Else
                            Return 1

                        End If
                    Case Else
                        Return 1
                End Select


            End Get
        End Property

        ''' <summary>
        ''' Any exception while reaching the project, such as a case with no project, yields 0. The
        ''' table lookups then use 0.
        ''' </summary>
        Public ReadOnly Property Standard As Integer Implements IEnvironmentViewModel.Standard
            Get
                Try
                    Return _SRCase.SRProject.Standard


                Catch ex As Exception
                    Return 0
                End Try

            End Get
        End Property

        '' ServiceLineDensity
        Public Property ServiceLineDensitySelectedItem As SRTableRow Implements IEnvironmentViewModel.ServiceLineDensitySelectedItem
            Get

                ' On first read, maps the saved index on the case to a row and caches it. Later
                ' reads return the cached row even if the table has changed.
                If (_ServiceLineDensitySelectedItem Is Nothing) Then
                    _ServiceLineDensitySelectedItem = ServiceLineDensityTable.GetRowFromIndex(_SRCase.ServiceLineDensity)
                End If


                Return _ServiceLineDensitySelectedItem
            End Get
            Set(value As SRTableRow)
                If SetPropertyValue(_ServiceLineDensitySelectedItem, value, Function() ServiceLineDensitySelectedItem, _UndoService, True) Then

                    ' Saving the row index lets a later instance find the same row again through
                    ' GetRowFromIndex.
                    _SRCase.ServiceLineDensity = _ServiceLineDensitySelectedItem.Index

                    ' During an undo or redo, CE is left alone, because its own recorded change is
                    ' replayed separately.
                    If Not _UndoService.IsUndoingOrRedoing Then
                        CE = _ServiceLineDensitySelectedItem.Value
                    End If

                    ' Called after CE is assigned, so the CE edit lands in the same change set
                    ' batch as the row change.
                    _UndoService.EndChangeSetBatch()


                    RaisePropertyChanged(Function() ServiceLineDensitySelectedItem)

                End If


            End Set
        End Property

        ''' <summary>
        ''' Fetched from the repository again on every read, using the current Standard.
        ''' </summary>
        Public ReadOnly Property ServiceLineDensityTable As SRTable Implements IEnvironmentViewModel.ServiceLineDensityTable
            Get
                Return _SRDataRepository.GetSRTable(Standard, "ServiceLineDensityValues")
            End Get

        End Property

        Public Property CE As Double Implements IEnvironmentViewModel.CE
            Get
                Return _SRCase.CE
            End Get
            Set(value As Double)
                If SetPropertyValue(_SRCase.CE, value, Function() CE, _UndoService) Then
                    RaisePropertyChanged(Function() CE)

                End If
            End Set
        End Property


        Public Property FlashDensityInputModeSelectedItem As SRTableRow Implements IEnvironmentViewModel.FlashDensityInputModeSelectedItem
            Get
                Return _FlashDensityInputModeSelectedItem

            End Get
            Set(value As SRTableRow)
                If _
                    SetPropertyValue(_FlashDensityInputModeSelectedItem, value, Function() FlashDensityInputModeSelectedItem, _UndoService) _
                    Then
                    ' The row's Index becomes the saved mode. The constructor later uses that
                    ' number as a position in SRTableRows, so each row's Index must equal its
                    ' position.
                    FlashDensityInputMode = _FlashDensityInputModeSelectedItem.Index

                    RaisePropertyChanged(Function() FlashDensityInputModeSelectedItem)


                End If
            End Set

        End Property

        Public ReadOnly Property FlashDensityInputModeTable As SRTable Implements IEnvironmentViewModel.FlashDensityInputModeTable

            Get
                Return _FlashDensityInputModeTable
            End Get


        End Property

#End Region


        ''' <summary>
        ''' _SRCase must be assigned before the table lookup, because Standard reads the project
        ''' through it.
        ''' </summary>
        Sub New(SRCase As SRCase, ByVal UndoService As IUndoService, ByVal SRDataRepository As ISRDataRepository)

            _SRCase = SRCase
            _UndoService = UndoService
            _SRDataRepository = SRDataRepository


            'Bind the flash density input mode list from its saved integer value
            _FlashDensityInputModeTable = _SRDataRepository.GetSRTable(Standard, "FlashDensityInputMode")
            ' If the repository returns no table, the selected mode row stays Nothing.
            If _FlashDensityInputModeTable IsNot Nothing Then
                ' The saved mode is used as a list position, so a mode outside the table's row
                ' range throws here.
                _FlashDensityInputModeSelectedItem = _FlashDensityInputModeTable.SRTableRows(_SRCase.FlashDensityInputMode)

            End If


        End Sub


    End Class
End Namespace
