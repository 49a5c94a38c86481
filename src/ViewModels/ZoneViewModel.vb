' Wraps one zone model for editing in a bound view. Editable values are read from the zone, or
' from its protection settings, and written back through the shared undo service. Read-only totals
' and flags come from the zone's case. Lookup-table choices are held as row selections: picking a
' row writes the row's position into the zone and, outside undo replay, copies the row's value
' into a matching numeric property, sometimes cascading into other choices. Change events from the
' zone, its case and the case's zone list are forwarded under "Zone.", "SRCase." and "Zones" keys,
' so properties tagged with DependsUpon using those keys are announced again. Two apply commands
' and a calculator request derive values from other inputs.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.DAL
Imports MonitoredUndo
Imports System.ComponentModel
Imports Prism.Commands
Imports System.ComponentModel.DataAnnotations
Imports StrikeRisk.Modules
Imports StrikeRisk.Infrastructure.Localisation
Imports System.Windows.Input
Imports System.Collections.Specialized
Imports Prism.Interactivity.InteractionRequest


Namespace ViewModels

    ''' <summary>
    ''' Each instance is built around one existing zone. The zone, its case and the undo service are
    ''' shared with other code. Apart from the row selections, the selection index, IsSelected and
    ''' the caption word, this class keeps no data of its own; every other value is read from the
    ''' models each time.
    ''' </summary>
    Public Class ZoneViewModel : Inherits ViewModelBase : Implements IZoneViewModel, ISupportsUndo

        ''' <summary>
        ''' Source for nearly every value exposed here; its SRCase supplies the case-wide totals,
        ''' the standard, the consider flags and the zone list.
        ''' </summary>
        Private ReadOnly _srZone As SRZone
        ''' <summary>
        ''' Every recorded edit goes through this service, and its token is also the undo root
        ''' reported by GetUndoRoot.
        ''' </summary>
        Private ReadOnly _undoService As IUndoService
        Private ReadOnly _resourceManagerService As IResourceManagerService
        ''' <summary>
        ''' Supplies lookup tables, looked up by the current Standard and a table name.
        ''' </summary>
        Private ReadOnly _srDataRepository As ISRDataRepository


        ''' <summary>
        ''' Order matters here: handlers are attached first, then the localised caption word is
        ''' read, then tables are loaded for the Standard in force at this moment. The table fields
        ''' are ReadOnly, so they are never reloaded if the project's standard changes later.
        ''' </summary>
        Sub New(SRZone As SRZone, undoService As IUndoService, resourceManagerService As IResourceManagerService, srDataRepository As ISRDataRepository)
            _srZone = SRZone
            _undoService = undoService
            _resourceManagerService = resourceManagerService
            _srDataRepository = srDataRepository


            ' Failures inside are swallowed, so a zone without a case still gets a working view
            ' model, just without forwarded case events.
            Addhandlers()

            InitaliseResourceStrings()


            'Instantiate values out of the properties
            _l1DueToOvervoltageTable = _srDataRepository.GetSRTable(Standard, "L1DueToOvervoltage")
            ' Each table is fetched once by Standard, which is 0 when the case or project cannot
            ' be read. The two L1 and L2 fire tables are not held here; their properties query the
            ' repository on every read instead.
            _fireProtectionSystemTable = _srDataRepository.GetSRTable(Standard, "FireProtectionSystem")
            _l1DueToSpecialHazardTable = _srDataRepository.GetSRTable(Standard, "L1DueToSpecialHazard")
            _l1DueToStepAndTouchVoltageTable = _srDataRepository.GetSRTable(Standard, "L1DueToStepAndTouchVoltage")
            _l2DueToOvervoltageTable = _srDataRepository.GetSRTable(Standard, "L2DueToOvervoltage")
            _l3DueToFireOrPhysicalDamageTable = _srDataRepository.GetSRTable(Standard, "L3DueToFireOrPhysicalDamage")
            _l4DueToFireOrPhysicalDamageTable = _srDataRepository.GetSRTable(Standard, "L4DueToFireOrPhysicalDamage")
            _zoneLocationTable = _srDataRepository.GetSRTable(Standard, "ZoneLocation")
            _shieldAtZoneBoundaryTable = _srDataRepository.GetSRTable(Standard, "ShieldAtZoneBoundary")
            _l4DueToOvervoltageTable = _srDataRepository.GetSRTable(Standard, "L4DueToOvervoltage")
            _l4DueToSpecialHazardTable = _srDataRepository.GetSRTable(Standard, "L4DueToSpecialHazard")
            _l4DueToStepAndTouchVoltageTable = _srDataRepository.GetSRTable(Standard, "L4DueToStepAndTouchVoltage")
            _riskOfFireOrPhysicalDamageTable = _srDataRepository.GetSRTable(Standard, "RiskOfFireOrPhysicalDamage")
            _typeOfSoilOrFloorTable = _srDataRepository.GetSRTable(Standard, "TypeOfSoilOrFloor")

            ' Selections are assigned to the backing fields rather than through the setters. As a
            ' result, opening a zone records no undo step and does not overwrite the zone's stored
            ' numeric values with table values. The stored index is used as a position in
            ' SRTableRows, so a zone holding 2 selects the third row. A table that came back
            ' Nothing leaves its selection unset.
            If _l1DueToOvervoltageTable IsNot Nothing Then _l1DueToOvervoltageSelectedItem = _l1DueToOvervoltageTable.SRTableRows(_srZone.L1DueToOvervoltage)
            If _fireProtectionSystemTable IsNot Nothing Then _fireProtectionSystemSelectedItem = _fireProtectionSystemTable.SRTableRows(_srZone.FireProtectionSystem)
            If _l1DueToSpecialHazardTable IsNot Nothing Then _l1DueToSpecialHazardSelectedItem = _l1DueToSpecialHazardTable.SRTableRows(_srZone.L1DueToSpecialHazard)
            If _l1DueToStepAndTouchVoltageTable IsNot Nothing Then _l1DueToStepAndTouchVoltageSelectedItem = _l1DueToStepAndTouchVoltageTable.SRTableRows(_srZone.L1DueToStepAndTouchVoltage)
            If _l2DueToOvervoltageTable IsNot Nothing Then _l2DueToOvervoltageSelectedItem = _l2DueToOvervoltageTable.SRTableRows(_srZone.L2DueToOvervoltage)
            If _l3DueToFireOrPhysicalDamageTable IsNot Nothing Then _l3DueToFireOrPhysicalDamageSelectedItem = _l3DueToFireOrPhysicalDamageTable.SRTableRows(_srZone.L3DueToFireOrPhysicalDamage)
            If _l4DueToFireOrPhysicalDamageTable IsNot Nothing Then _l4DueToFireOrPhysicalDamageSelectedItem = _l4DueToFireOrPhysicalDamageTable.SRTableRows(_srZone.L4DueToFireOrPhysicalDamage)
            If _zoneLocationTable IsNot Nothing Then _zoneLocationSelectedItem = _zoneLocationTable.SRTableRows(_srZone.ZoneLocation)
            If _shieldAtZoneBoundaryTable IsNot Nothing Then _shieldAtZoneBoundarySelectedItem = _shieldAtZoneBoundaryTable.SRTableRows(_srZone.ShieldAtZoneBoundary)
            If _l4DueToOvervoltageTable IsNot Nothing Then _l4DueToOvervoltageSelectedItem = _l4DueToOvervoltageTable.SRTableRows(_srZone.L4DueToOvervoltage)
            If _l4DueToSpecialHazardTable IsNot Nothing Then _l4DueToSpecialHazardSelectedItem = _l4DueToSpecialHazardTable.SRTableRows(_srZone.L4DueToSpecialHazard)
            If _l4DueToStepAndTouchVoltageTable IsNot Nothing Then _l4DueToStepAndTouchVoltageSelectedItem = _l4DueToStepAndTouchVoltageTable.SRTableRows(_srZone.L4DueToStepAndTouchVoltage)
            If _riskOfFireOrPhysicalDamageTable IsNot Nothing Then _riskOfFireOrPhysicalDamageSelectedItem = _riskOfFireOrPhysicalDamageTable.SRTableRows(_srZone.RiskOfFireOrPhysicalDamage)
            If _typeOfSoilOrFloorTable IsNot Nothing Then _typeOfSoilOrFloorSelectedItem = _typeOfSoilOrFloorTable.SRTableRows(_srZone.TypeOfSoilOrFloor)
        End Sub

        ''' <summary>
        ''' Plain flag for the view: setting it raises no PropertyChanged and records nothing in
        ''' undo.
        ''' </summary>
        Private _isSelected As Boolean

        ''' <summary>
        ''' Changes whether the Zone is selected or not based on the current value of IsSelected
        ''' </summary>
        ''' <value>Boolean value of IsSelected</value>
        ''' <returns>Boolean value of whether the Zone is Selected</returns>
        Public Property IsSelected As Boolean Implements IZoneViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If _isSelected = value Then
                    Exit Property
                End If

                _isSelected = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the value of the SRZone Identification
        ''' </summary>
        ''' <value>String the value of the Identification property</value>
        ''' <returns>Returns a string with the the identification of the Zone</returns>
        <StringLength(250)>
        Public Property Identification As String Implements IZoneViewModel.Identification
            Get
                Return _srZone.Identification
            End Get
            Set(value As String)
                ' An equal value is ignored. Otherwise the old and new text go to the undo service
                ' before the zone is written, so undo can restore the earlier identification.
                ' Caption reads the same zone field.
                If _srZone.Identification <> value Then
                    _undoService.OnChanging(Me, "Identification", _srZone.Identification, value)
                    _srZone.Identification = value
                    RaisePropertyChanged("Identification")
                End If
            End Set
        End Property


        ''' <summary>
        ''' Kept only in this view model and never written to the zone, yet changes to it are still
        ''' recorded for undo.
        ''' </summary>
        Private _selectedIndex As Integer

        ''' <summary>
        ''' Sets or gets the Selected Index of the Zone
        ''' </summary>
        ''' <value>Integer value of the Selected Index of the Zone</value>
        ''' <returns>Integer value</returns>
        Public Property SelectedIndex As Integer Implements IZoneViewModel.SelectedIndex
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If _selectedIndex <> value Then
                    _undoService.OnChanging(Me, "SelectedIndex", _selectedIndex, value)
                    _selectedIndex = value
                    RaisePropertyChanged("SelectedIndex")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the Hours Present Per Year for the Zone
        ''' </summary>
        ''' <value>Integer - Hours Present Per Year</value>
        ''' <returns>Integer - the value of the Hours Present Per Year</returns>
        <Required, Range(0, 8765)>
        Public Property HoursPresentPerYear As Integer Implements IZoneViewModel.HoursPresentPerYear
            Get
                Return _srZone.HoursPresentPerYear
            End Get
            Set(value As Integer)
                ' SetPropertyValue reports whether the value changed, and only then is the change
                ' announced. It passes False here, where the row selection setters pass True and
                ' then end a change-set batch. Range(0, 8765) leaves room for the largest product
                ' of the apply command, 24 * 7 * 52 = 8736.
                If SetPropertyValue(_srZone.HoursPresentPerYear, value, Function() HoursPresentPerYear, _undoService, False) Then
                    RaisePropertyChanged(Function() HoursPresentPerYear)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the value of the Days Present Per Week
        ''' </summary>
        ''' <value>Integer - the Days Present Per Week</value>
        ''' <returns>Integer - the Days Present Per Week</returns>
        <Required, Range(0, 7)>
        Public Property DaysPresentPerWeek As Integer Implements IZoneViewModel.DaysPresentPerWeek
            Get
                Return _srZone.DaysPresentPerWeek
            End Get
            Set(value As Integer)
                ' One of the three factors that HoursPresentApplyCommandDelegate multiplies;
                ' changing it does not by itself update HoursPresentPerYear.
                If SetPropertyValue(_srZone.DaysPresentPerWeek, value, Function() DaysPresentPerWeek, _undoService, False) Then
                    RaisePropertyChanged(Function() DaysPresentPerWeek)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets the value of the Hours Present Per Day
        ''' </summary>
        ''' <value>Integer - the Hours Present Per Day</value>
        ''' <returns>Returns an integer the value of the Hours Present Per Day</returns>
        <Required, Range(0, 24)>
        Public Property HoursPresentPerDay As Integer Implements IZoneViewModel.HoursPresentPerDay
            Get
                Return _srZone.HoursPresentPerDay
            End Get
            Set(value As Integer)
                ' Second factor of the yearly hours product; the apply command must be run to
                ' carry a change into HoursPresentPerYear.
                If SetPropertyValue(_srZone.HoursPresentPerDay, value, Function() HoursPresentPerDay, _undoService, False) Then
                    RaisePropertyChanged(Function() HoursPresentPerDay)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the value of the property Weeks Present Per Year
        ''' </summary>
        ''' <value>Integer - weeks present per year</value>
        ''' <returns>Returns the value of tha Weeks Present Per year as an Integer</returns>
        <Required, Range(0, 52)>
        Public Property WeeksPresentPerYear As Integer Implements IZoneViewModel.WeeksPresentPerYear
            Get
                Return _srZone.WeeksPresentPerYear
            End Get
            Set(value As Integer)
                ' Third factor of the yearly hours product, limited to 52 by its Range attribute.
                If SetPropertyValue(_srZone.WeeksPresentPerYear, value, Function() WeeksPresentPerYear, _undoService, False) Then
                    RaisePropertyChanged(Function() WeeksPresentPerYear)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets the Number of Persons in the zone
        ''' </summary>
        ''' <value>Integer - the Number of Persons in the Zone</value>
        ''' <returns>Number of persons in zone as an integer</returns>
        <Required, Range(0, 500)>
        Public Property NumberOfPersonsInZone As Integer Implements IZoneViewModel.NumberOfPersonsInZone
            Get
                Return _srZone.NumberOfPersonsInZone
            End Get
            Set(value As Integer)
                ' When the zone reports a change to this value, nt is announced again through its
                ' "Zone.NumberOfPersonsInZone" key.
                If SetPropertyValue(_srZone.NumberOfPersonsInZone, value, Function() NumberOfPersonsInZone, _undoService, False) Then
                    RaisePropertyChanged(Function() NumberOfPersonsInZone)
                End If
            End Set
        End Property

        Public Property CostOfFireProtection As Double Implements IZoneViewModel.CostOfFireProtection
            Get
                Return _srZone.CostOfFireProtection
            End Get
            Set(value As Double)
                ' Same undoable set-and-announce pattern as the other plain numeric properties.
                If SetPropertyValue(_srZone.CostOfFireProtection, value, Function() CostOfFireProtection, _undoService, False) Then
                    RaisePropertyChanged(Function() CostOfFireProtection)
                End If
            End Set
        End Property

        Public Property CostOfShieldProtection As Double Implements IZoneViewModel.CostOfShieldProtection
            Get
                Return _srZone.CostOfShieldProtection
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.CostOfShieldProtection, value, Function() CostOfShieldProtection, _undoService, False) Then
                    RaisePropertyChanged(Function() CostOfShieldProtection)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shows the case-level Nt, not a zone value. The setter discards input, so a two-way
        ''' binding cannot change it. The DependsUpon key refreshes it when this zone's person count
        ''' changes.
        ''' </summary>
        <DependsUpon("Zone.NumberOfPersonsInZone")>
        Public Property nt As Double Implements IZoneViewModel.nt
            Get
                Return _srZone.SRCase.Nt
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property NumberOfUsersServedByZone As Integer Implements IZoneViewModel.NumberOfUsersServedByZone
            Get
                Return _srZone.NumberOfUsersServedByZone
            End Get
            Set(value As Integer)
                ' Zone-level count; the case-level figure beside it is read from nz2 and cannot be
                ' edited here.
                If SetPropertyValue(_srZone.NumberOfUsersServedByZone, value, Function() NumberOfUsersServedByZone, _undoService, False) Then
                    RaisePropertyChanged(Function() NumberOfUsersServedByZone)
                End If
            End Set
        End Property

        Public Property TotalNumberOfUsersServedByStructure As Integer Implements IZoneViewModel.TotalNumberOfUsersServedByStructure
            Get
                ' CInt rounds the case's nz2 to the nearest integer, with halves going to the even
                ' neighbour, so 2.5 shows as 2 and 3.5 as 4. Writes are discarded.
                Return CInt(_srZone.SRCase.nz2)
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property HeritageCost As Double Implements IZoneViewModel.HeritageCost
            Get
                Return _srZone.HeritageCost
            End Get
            Set(value As Double)
                ' This zone's share; TotalHeritageCost below reads the case-wide figure.
                If SetPropertyValue(_srZone.HeritageCost, value, Function() HeritageCost, _undoService, False) Then
                    RaisePropertyChanged(Function() HeritageCost)
                End If
            End Set
        End Property

        Public Property TotalHeritageCost As Double Implements IZoneViewModel.TotalHeritageCost
            Get
                ' Case-wide figure; the setter discards input.
                Return _srZone.SRCase.HeritageCost
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property costCa As Double Implements IZoneViewModel.costCa
            Get
                Return _srZone.costCa
            End Get
            Set(value As Double)
                ' costCa, costCb, costCc and costCs are each listed as a dependency of costCt. A
                ' zone change event for any of them therefore announces the case total again.
                If SetPropertyValue(_srZone.costCa, value, Function() costCa, _undoService, False) Then
                    RaisePropertyChanged(Function() costCa)
                End If
            End Set
        End Property

        Public Property costCb As Double Implements IZoneViewModel.costCb
            Get
                Return _srZone.costCb
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.costCb, value, Function() costCb, _undoService, False) Then
                    RaisePropertyChanged(Function() costCb)
                End If
            End Set
        End Property

        Public Property costCc As Double Implements IZoneViewModel.costCc
            Get
                Return _srZone.costCc
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.costCc, value, Function() costCc, _undoService, False) Then
                    RaisePropertyChanged(Function() costCc)
                End If
            End Set
        End Property

        Public Property costCs As Double Implements IZoneViewModel.costCs
            Get
                Return _srZone.costCs
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.costCs, value, Function() costCs, _undoService, False) Then
                    RaisePropertyChanged(Function() costCs)
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the case-level total, read-only here, told again when this zone's costs change.
        ''' </summary>
        <DependsUpon("Zone.costCa"), DependsUpon("Zone.costCb"), DependsUpon("Zone.costCc"), DependsUpon("Zone.costCs")>
        Public ReadOnly Property costCt As Double Implements IZoneViewModel.costCt
            Get
                Return _srZone.SRCase.costCt
            End Get
        End Property

        Public Property KS2 As Double Implements IZoneViewModel.KS2
            Get
                ' Written by three paths: direct entry, the shield row setter outside undo replay,
                ' and MeshWidthApplyCommandDelegate. Whichever runs last decides the value.
                Return _srZone.KS2
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.KS2, value, Function() KS2, _undoService, False) Then
                    RaisePropertyChanged(Function() KS2)
                End If
            End Set
        End Property

        <Required>
        Public Property MeshWidth As Integer Implements IZoneViewModel.MeshWidth
            Get
                ' Input for MeshWidthApplyCommandDelegate only; editing it leaves KS2 unchanged
                ' until that command runs.
                Return _srZone.MeshWidth
            End Get
            Set(value As Integer)
                If SetPropertyValue(_srZone.MeshWidth, value, Function() MeshWidth, _undoService, False) Then
                    RaisePropertyChanged(Function() MeshWidth)
                End If
            End Set
        End Property

        Public Property Lf1 As Double Implements IZoneViewModel.Lf1
            Get
                ' Filled from the L1 fire row and from calculator slot 1, and also editable
                ' directly.
                Return _srZone.Lf1
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.Lf1, value, Function() Lf1, _undoService, False) Then
                    RaisePropertyChanged(Function() Lf1)
                End If
            End Set
        End Property

        Public Property Lf2 As Double Implements IZoneViewModel.Lf2
            Get
                ' Filled from the L2 fire row and from calculator slot 3.
                Return _srZone.Lf2
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.Lf2, value, Function() Lf2, _undoService, False) Then
                    RaisePropertyChanged(Function() Lf2)
                End If
            End Set
        End Property

        Public Property Lf3 As Double Implements IZoneViewModel.Lf3
            Get
                ' Filled from the L3 fire row and from calculator slot 5.
                Return _srZone.Lf3
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.Lf3, value, Function() Lf3, _undoService, False) Then
                    RaisePropertyChanged(Function() Lf3)
                End If
            End Set
        End Property

        Public Property Lo2 As Double Implements IZoneViewModel.Lo2
            Get
                ' Filled from the L2 overvoltage row and from calculator slot 4.
                Return _srZone.Lo2
            End Get

            Set(value As Double)
                If SetPropertyValue(_srZone.Lo2, value, Function() Lo2, _undoService, False) Then
                    RaisePropertyChanged(Function() Lo2)
                End If
            End Set
        End Property

        Public Property Lt1 As Double Implements IZoneViewModel.Lt1
            Get
                ' Filled from the L1 step-and-touch row and from calculator slot 0.
                Return _srZone.Lt1
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.Lt1, value, Function() Lt1, _undoService, False) Then
                    RaisePropertyChanged(Function() Lt1)
                End If
            End Set
        End Property

        Public Property rf As Double Implements IZoneViewModel.rf
            Get
                ' Filled from the risk-of-fire row outside undo replay, and also editable
                ' directly.
                Return _srZone.rf
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.rf, value, Function() rf, _undoService, False) Then
                    RaisePropertyChanged(Function() rf)
                End If
            End Set
        End Property

        ''' <summary>
        ''' MonitoredUndo groups changes by root object. Every view model built with the same undo
        ''' service reports the same token, so they share one undo history.
        ''' </summary>
        Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            Return _undoService.UndoToken
        End Function

        ''' <summary>
        ''' Friend, so only this assembly can reach the wrapped model directly.
        ''' </summary>
        Friend ReadOnly Property SRZone As SRZone Implements IZoneViewModel.SRZone
            Get
                Return _srZone
            End Get
        End Property

        ''' <summary>
        ''' Default caption word, replaced by the localised string when the lookup succeeds.
        ''' </summary>
        Private _zoneViewModelZone As String = "Zone"

        ''' <summary>
        ''' Any failure in the resource lookup is swallowed, leaving the default word in place.
        ''' </summary>
        Private Sub InitaliseResourceStrings()
            Try
                _zoneViewModelZone = _resourceManagerService.GetResourceString("CoreStrings", "ZoneViewModel_Zone")
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns 0 when the zone has no case, and also when reading the project throws, such as
        ''' for a case with no project. Every Select Case on Standard in this class treats 0 the
        ''' same as 1.
        ''' </summary>
        Public ReadOnly Property Standard As Integer Implements IZoneViewModel.Standard

            Get
                Try
                    If Not IsNothing(_srZone.SRCase) Then
                        Return _srZone.SRCase.SRProject.Standard
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        Public ReadOnly Property ConsiderR1 As Boolean Implements IZoneViewModel.ConsiderR1
            Get
                ' Each of the four consider flags is read straight from the case; none has a
                ' setter.
                Return _srZone.SRCase.ConsiderR1
            End Get
        End Property

        Public ReadOnly Property ConsiderR2 As Boolean Implements IZoneViewModel.ConsiderR2
            Get
                Return _srZone.SRCase.ConsiderR2
            End Get
        End Property

        Public ReadOnly Property ConsiderR3 As Boolean Implements IZoneViewModel.ConsiderR3
            Get
                Return _srZone.SRCase.ConsiderR3
            End Get
        End Property

        Public ReadOnly Property ConsiderR4 As Boolean Implements IZoneViewModel.ConsiderR4
            Get
                Return _srZone.SRCase.ConsiderR4
            End Get
        End Property

        Private Sub Addhandlers()
            Try
                ' If SRCase is Nothing, the case's AddHandler throws after the zone's own
                ' PropertyChanged handler is attached. The exception is swallowed, so
                ' construction continues without the case's change forwarding.
                AddHandler _srZone.PropertyChanged, AddressOf SRZone_PropertyChanged
                AddHandler _srZone.SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                ' This subscription lets SingleZone, and anything else keyed on "Zones", refresh
                ' when zones are added to or removed from the case.
                AddHandler _srZone.SRCase.Zones.CollectionChanged, AddressOf Zones_CollectionChanged
            Catch ex As Exception

            End Try
        End Sub

        Private Sub SRCase_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Adds the "SRCase." prefix so the case's property names match DependsUpon keys
            ' written in that form.
            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)
        End Sub

        ''' <summary>
        ''' Under standards 0 and 1, location row 0 gives "ru" and any other row gives "ra"; every
        ''' other standard gives "rt". The label refreshes through the "Zone.ZoneLocation" key when
        ''' the zone reports its location changing.
        ''' </summary>
        <DependsUpon("Zone.ZoneLocation")>
        Public ReadOnly Property ruLabel As String Implements IZoneViewModel.ruLabel
            Get
                Select Case Standard
                    Case 0, 1
                        Select Case ZoneLocationSelectedItem.Index
                            Case 0
                                Return "ru"
                            Case Else
                                Return "ra"
                        End Select
                    Case Else
                        Return "rt"
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Matches the reset rules in RiskOfFireOrPhysicalDamageSelectedItem. Under standards 0 and
        ''' 1 the control is disabled only for risk row 4; under other standards it is disabled for
        ''' rows 1, 2 and 3. The same rows force the fire protection choice back to row 0, so after
        ''' the user picks such a risk row, the disabled control shows row 0.
        ''' </summary>
        Public ReadOnly Property FireProtectionSystemEnabled As Boolean Implements IZoneViewModel.FireProtectionSystemEnabled
            Get
                Select Case Standard
                    Case 0, 1
                        Select Case RiskOfFireOrPhysicalDamageSelectedItem.Index
                            Case 4
                                Return False
                            Case Else
                                Return True
                        End Select
                    Case Else
                        Select Case RiskOfFireOrPhysicalDamageSelectedItem.Index
                            Case 1, 2, 3
                                Return False
                            Case Else
                                Return True
                        End Select
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Mesh width is editable only when shield row 6 is chosen and the case has more than one
        ''' zone. Any other shield row disables it whatever the zone count.
        ''' </summary>
        Public ReadOnly Property MeshWidthEnabled As Boolean Implements IZoneViewModel.MeshWidthEnabled
            Get
                Select Case ShieldAtZoneBoundarySelectedItem.Index
                    Case 6
                        Return ShieldEnabled
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Command fields are created in field initialisers, which run before the constructor body.
        ''' Their can-execute functions return True, so the commands are always enabled.
        ''' </summary>
        Private ReadOnly _hoursPresentApplyCommand As DelegateCommand = New DelegateCommand(AddressOf HoursPresentApplyCommandDelegate, AddressOf CanHoursPresentApplyCommandDelegate)
        Public ReadOnly Property HoursPresentApplyCommand As ICommand Implements IZoneViewModel.HoursPresentApplyCommand
            Get
                Return _hoursPresentApplyCommand
            End Get
        End Property

        ''' <summary>
        ''' Overwrites the yearly figure with hours per day × days per week × weeks per year. For
        ''' example, 8, 5 and 46 give 1840. The write goes through the normal setter, so it is
        ''' undoable, and a product equal to the current value is ignored.
        ''' </summary>
        Public Sub HoursPresentApplyCommandDelegate()
            HoursPresentPerYear = HoursPresentPerDay * DaysPresentPerWeek * WeeksPresentPerYear
        End Sub

        Public Function CanHoursPresentApplyCommandDelegate() As Boolean
            Return True
        End Function


        Private ReadOnly _meshWidthApplyCommand As DelegateCommand = New DelegateCommand(AddressOf MeshWidthApplyCommandDelegate, AddressOf CanMeshWidthApplyCommandDelegate)
        Public ReadOnly Property MeshWidthApplyCommand As ICommand Implements IZoneViewModel.MeshWidthApplyCommand
            Get
                Return _meshWidthApplyCommand
            End Get
        End Property

        ''' <summary>
        ''' Sets KS2 to MeshWidth times 0.0012, so a width of 5 gives 0.006. The KS2 setter is used,
        ''' so the change is undoable, and it replaces any value copied from the shield row.
        ''' </summary>
        Public Sub MeshWidthApplyCommandDelegate()
            KS2 = MeshWidth * 0.0012
        End Sub

        Public Function CanMeshWidthApplyCommandDelegate() As Boolean
            Return True
        End Function

        Public ReadOnly Property ShieldEnabled As Boolean Implements IZoneViewModel.ShieldEnabled
            Get
                Try
                    ' True when the case holds two or more zones. Any exception while reading the
                    ' case or its zone list yields False.
                    Return _srZone.SRCase.Zones.Count > 1
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Private Sub Zones_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' Announces again every property keyed on "Zones", such as SingleZone.
            RaiseDependentPropertyChangedEvents("Zones")
        End Sub

        Public ReadOnly Property Caption As String Implements IZoneViewModel.Caption
            Get
                ' Built from the localised word, the zone number and, when present, the
                ' identification. Zone 3 named "Office" gives the word followed by "3 - Office".
                ' An empty or Nothing identification gives the word and "3" alone, because Len
                ' returns 0 for both.
                If Len(_srZone.Identification) > 0 Then
                    Return _zoneViewModelZone & " " & _srZone.ZoneNo & " - " & _srZone.Identification
                Else
                    Return _zoneViewModelZone & " " & _srZone.ZoneNo
                End If
            End Get
        End Property

        Private Sub SRZone_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Forwards each zone change as "Zone." plus the property name. This is the key format
            ' used by the DependsUpon attributes on nt, costCt and ruLabel.
            RaiseDependentPropertyChangedEvents("Zone." & e.PropertyName)
        End Sub

        ''' <summary>
        ''' The command carries the calculator slot from the view as a string.
        ''' </summary>
        Private ReadOnly _showCalculatorCommand As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf ShowCalculatorCommandDelegate, AddressOf CanShowCalculatorCommandDelegate)
        ''' <summary>
        ''' The view observes this request and shows the calculator. The callback passed to Raise
        ''' runs when that interaction closes.
        ''' </summary>
        Private ReadOnly _showCalculatorRequest As New InteractionRequest(Of CalculatorViewModel)

        Public ReadOnly Property ShowCalculator As ICommand Implements IZoneViewModel.ShowCalculator
            Get
                Return _showCalculatorCommand
            End Get
        End Property

        ''' <summary>
        ''' The string slot is compared against numbers, so "0" to "5" choose LOSS0 to LOSS5, and
        ''' any other numeric text, such as "6", falls through to LOSS6.
        ''' </summary>
        Public Sub ShowCalculatorCommandDelegate(index As String)

            Dim LOSS As SRLoss
            Select Case index
                Case 0
                    LOSS = _srZone.LOSS0
                Case 1
                    LOSS = _srZone.LOSS1
                Case 2
                    LOSS = _srZone.LOSS2
                Case 3
                    LOSS = _srZone.LOSS3
                Case 4
                    LOSS = _srZone.LOSS4
                Case 5
                    LOSS = _srZone.LOSS5
                Case Else
                    LOSS = _srZone.LOSS6
            End Select

            ' The calculator starts from the chosen loss object's Np, Nt and Tp. On confirm, slots
            ' 0 to 5 write its LX result into Lt1, Lf1, Lo1, Lf2, Lo2 and Lf3 in that order,
            ' through their undoable setters. Any other slot writes no loss value but still stores
            ' the three inputs. Those inputs go straight onto the loss object, outside the undo
            ' service. Cancel leaves everything unchanged.
            ShowCalculatorRequest.Raise(New CalculatorViewModel(LOSS.Np, LOSS.Nt, LOSS.Tp, CInt(index)) With {.Title = "Loss Calculator"},
                                    Sub(vm)
                                        If Not vm.Cancel Then
                                            Select Case index
                                                Case 0
                                                    Lt1 = vm.LX
                                                Case 1
                                                    Lf1 = vm.LX
                                                Case 2
                                                    Lo1 = vm.LX
                                                Case 3
                                                    Lf2 = vm.LX
                                                Case 4
                                                    Lo2 = vm.LX
                                                Case 5
                                                    Lf3 = vm.LX
                                            End Select
                                            LOSS.Np = vm.np
                                            LOSS.Nt = vm.nt
                                            LOSS.Tp = vm.tp
                                        End If
                                    End Sub)


        End Sub
        Public Function CanShowCalculatorCommandDelegate() As Boolean

            Return True
        End Function

        ''' <summary>
        ''' Exposed so the view's interaction trigger can bind to it.
        ''' </summary>
        Public ReadOnly Property ShowCalculatorRequest As InteractionRequest(Of CalculatorViewModel)
            Get
                Return _showCalculatorRequest
            End Get
        End Property

        <ModelBase.DependsUpon("Zones")>
        Public ReadOnly Property SingleZone As Boolean Implements IZoneViewModel.SingleZone
            Get
                ' True when the case holds more than one zone. It is announced again through the
                ' "Zones" key whenever the case's zone list changes.
                Return _srZone.SRCase.Zones.Count > 1
            End Get
        End Property

        ''' <summary>
        ''' Gets the SRProtection setting for Insulation of Exposed Conductor based on PTU
        ''' </summary>
        ''' <value>Boolean value of whether the Insulation of Exposed Conductor PTU is selected</value>
        ''' <returns>Boolean value of whether the Insulation of Exposed Conductor PTU is selected</returns>
        Public Property InsulationOfExposedConductorPTU As Boolean Implements IZoneViewModel.InsulationOfExposedConductorPTU
            Get
                Return _srZone.Protection.InsulationOfExposedConductorPTU
            End Get
            Set(value As Boolean)
                ' The three PTU flags live on the zone's Protection object.
                ' ZoneLocationSelectedItem clears all three when location row 1 is picked outside
                ' undo replay.
                If SetPropertyValue(_srZone.Protection.InsulationOfExposedConductorPTU, value, Function() InsulationOfExposedConductorPTU, _undoService, False) Then
                    RaisePropertyChanged(Function() InsulationOfExposedConductorPTU)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the SRProtection setting for Physical Restrictions based on PTU
        ''' </summary>
        ''' <value>Boolean value of whether the Physical Restrictions PTU is selected</value>
        ''' <returns>Boolean value of whether the Physical Restrictions PTU is selected</returns>
        Public Property PhysicalRestrictionsPTU As Boolean Implements IZoneViewModel.PhysicalRestrictionsPTU
            Get
                Return _srZone.Protection.PhysicalRestrictionsPTU
            End Get
            Set(value As Boolean)
                If SetPropertyValue(_srZone.Protection.PhysicalRestrictionsPTU, value, Function() PhysicalRestrictionsPTU, _undoService, False) Then
                    RaisePropertyChanged(Function() PhysicalRestrictionsPTU)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets the SRProtection setting for Warning Notices based on PTU
        ''' </summary>
        ''' <value>Boolean Value of whether the Warning Notices PTU is selected</value>
        ''' <returns>Boolean Value of whether the Warning Notices PTU is selected</returns>
        Public Property WarningNoticesPTU As Boolean Implements IZoneViewModel.WarningNoticesPTU
            Get
                Return _srZone.Protection.WarningNoticesPTU
            End Get
            Set(value As Boolean)
                If SetPropertyValue(_srZone.Protection.WarningNoticesPTU, value, Function() WarningNoticesPTU, _undoService, False) Then
                    RaisePropertyChanged(Function() WarningNoticesPTU)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Unlike most selections, this one and its L2 counterpart are not filled by the
        ''' constructor; the getter resolves them on first read.
        ''' </summary>
        Dim _l1DueToFireOrPhysicalDamageSelectedItem As SRTableRow

        Public Property L1DueToFireOrPhysicalDamageSelectedItem As SRTableRow Implements IZoneViewModel.L1DueToFireOrPhysicalDamageSelectedItem
            Get
                ' Resolved from the zone's stored index through GetRowFromIndex. After that, the
                ' cached row is returned until the setter replaces it.
                If _l1DueToFireOrPhysicalDamageSelectedItem Is Nothing Then
                    _l1DueToFireOrPhysicalDamageSelectedItem = L1DueToFireOrPhysicalDamageTable.GetRowFromIndex(_srZone.L1DueToFireOrPhysicalDamage)
                End If
                Return _l1DueToFireOrPhysicalDamageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Pattern shared by the row setters. Once SetPropertyValue accepts the new row,
                ' its Index goes into the zone. Its Value is then copied into the matching loss
                ' property, Lf1 here, through that property's undoable setter. Only then is
                ' EndChangeSetBatch called, so the selection and the copied value come before the
                ' batch closes. During undo or redo the copy is skipped, and the loss value is
                ' left to whatever the history restores.
                If SetPropertyValue(_l1DueToFireOrPhysicalDamageSelectedItem, value, Function() L1DueToFireOrPhysicalDamageSelectedItem, _undoService, True) Then
                    _srZone.L1DueToFireOrPhysicalDamage = _l1DueToFireOrPhysicalDamageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lf1 = _l1DueToFireOrPhysicalDamageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L1DueToFireOrPhysicalDamageSelectedItem)
                End If

            End Set
        End Property

        Public ReadOnly Property L1DueToFireOrPhysicalDamageTable As SRTable Implements IZoneViewModel.L1DueToFireOrPhysicalDamageTable
            Get

                ' Fetched from the repository on every read, using the current Standard rather
                ' than the one in force at construction.
                Return _srDataRepository.GetSRTable(Standard, "L1DueToFireOrPhysicalDamage")

            End Get
        End Property

        Dim _l2DueToFireOrPhysicalDamageSelectedItem As SRTableRow

        Public Property L2DueToFireOrPhysicalDamageSelectedItem As SRTableRow Implements IZoneViewModel.L2DueToFireOrPhysicalDamageSelectedItem
            Get
                If _l2DueToFireOrPhysicalDamageSelectedItem Is Nothing Then
                    _l2DueToFireOrPhysicalDamageSelectedItem = L2DueToFireOrPhysicalDamageTable.GetRowFromIndex(_srZone.L2DueToFireOrPhysicalDamage)
                End If
                Return _l2DueToFireOrPhysicalDamageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Same sequence as the L1 fire selection, feeding Lf2 instead.
                If SetPropertyValue(_l2DueToFireOrPhysicalDamageSelectedItem, value, Function() L2DueToFireOrPhysicalDamageSelectedItem, _undoService, True) Then
                    _srZone.L2DueToFireOrPhysicalDamage = _l2DueToFireOrPhysicalDamageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lf2 = _l2DueToFireOrPhysicalDamageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L2DueToFireOrPhysicalDamageSelectedItem)
                End If
            End Set
        End Property

        Public ReadOnly Property L2DueToFireOrPhysicalDamageTable As SRTable Implements IZoneViewModel.L2DueToFireOrPhysicalDamageTable
            Get

                ' Like the L1 fire table, looked up anew on every read.
                Return _srDataRepository.GetSRTable(Standard, "L2DueToFireOrPhysicalDamage")

            End Get
        End Property

        Dim _l1DueToOvervoltageSelectedItem As SRTableRow

        Public Property L1DueToOvervoltageSelectedItem As SRTableRow Implements IZoneViewModel.L1DueToOvervoltageSelectedItem
            Get
                Return _l1DueToOvervoltageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Feeds Lo1, which calculator slot 2 also writes.
                If SetPropertyValue(_l1DueToOvervoltageSelectedItem, value, Function() L1DueToOvervoltageSelectedItem, _undoService, True) Then
                    _srZone.L1DueToOvervoltage = _l1DueToOvervoltageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lo1 = _l1DueToOvervoltageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L1DueToOvervoltageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l1DueToOvervoltageTable As SRTable
        Public ReadOnly Property L1DueToOvervoltageTable As SRTable Implements IZoneViewModel.L1DueToOvervoltageTable
            Get
                Return _l1DueToOvervoltageTable
            End Get

        End Property


        Public Property Lo1 As Double Implements IZoneViewModel.Lo1
            Get
                ' Written by the L1 overvoltage row and by calculator slot 2.
                Return _srZone.Lo1
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.Lo1, value, Function() Lo1, _undoService, False) Then
                    RaisePropertyChanged(Function() Lo1)
                End If
            End Set
        End Property


        Dim _fireProtectionSystemSelectedItem As SRTableRow

        Public Property FireProtectionSystemSelectedItem As SRTableRow Implements IZoneViewModel.FireProtectionSystemSelectedItem
            Get
                Return _fireProtectionSystemSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Copies the row value into rp outside undo replay. The risk-of-fire setter also
                ' drives this setter by choosing row 0.
                If SetPropertyValue(_fireProtectionSystemSelectedItem, value, Function() FireProtectionSystemSelectedItem, _undoService, True) Then
                    _srZone.FireProtectionSystem = _fireProtectionSystemSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        rp = _fireProtectionSystemSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() FireProtectionSystemSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _fireProtectionSystemTable As SRTable
        Public ReadOnly Property FireProtectionSystemTable As SRTable Implements IZoneViewModel.FireProtectionSystemTable
            Get
                Return _fireProtectionSystemTable
            End Get
        End Property

        Public Property rp As Double Implements IZoneViewModel.rp
            Get
                ' Set from the fire protection row, and editable directly as well.
                Return _srZone.rp
            End Get
            Set(value As Double)
                If SetPropertyValue(_srZone.rp, value, Function() rp, _undoService, False) Then
                    RaisePropertyChanged(Function() rp)
                End If
            End Set
        End Property


        Dim _l1DueToSpecialHazardSelectedItem As SRTableRow

        Public Property L1DueToSpecialHazardSelectedItem As SRTableRow Implements IZoneViewModel.L1DueToSpecialHazardSelectedItem
            Get
                Return _l1DueToSpecialHazardSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Unlike the Lf, Lo and Lt selections, the row value is written straight into the
                ' zone's hZ1 with no undo-replay check. The hZ1 property's setter discards input,
                ' so this selection is the only path in this class that changes hZ1.
                If SetPropertyValue(_l1DueToSpecialHazardSelectedItem, value, Function() L1DueToSpecialHazardSelectedItem, _undoService, True) Then
                    _srZone.L1DueToSpecialHazard = _l1DueToSpecialHazardSelectedItem.Index
                    _srZone.hZ1 = _l1DueToSpecialHazardSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L1DueToSpecialHazardSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l1DueToSpecialHazardTable As SRTable
        Public ReadOnly Property L1DueToSpecialHazardTable As SRTable Implements IZoneViewModel.L1DueToSpecialHazardTable
            Get

                Return _l1DueToSpecialHazardTable

            End Get
        End Property

        Public Property hZ1 As Double Implements IZoneViewModel.hZ1
            Get
                Return _srZone.hZ1
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _l1DueToStepAndTouchVoltageSelectedItem As SRTableRow

        Public Property L1DueToStepAndTouchVoltageSelectedItem As SRTableRow Implements IZoneViewModel.L1DueToStepAndTouchVoltageSelectedItem
            Get
                Return _l1DueToStepAndTouchVoltageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Feeds Lt1, which calculator slot 0 also writes.
                If SetPropertyValue(_l1DueToStepAndTouchVoltageSelectedItem, value, Function() L1DueToStepAndTouchVoltageSelectedItem, _undoService, True) Then
                    _srZone.L1DueToStepAndTouchVoltage = _l1DueToStepAndTouchVoltageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lt1 = _l1DueToStepAndTouchVoltageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L1DueToStepAndTouchVoltageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l1DueToStepAndTouchVoltageTable As SRTable
        Public ReadOnly Property L1DueToStepAndTouchVoltageTable As SRTable Implements IZoneViewModel.L1DueToStepAndTouchVoltageTable
            Get
                Return _l1DueToStepAndTouchVoltageTable
            End Get
        End Property

        Dim _l2DueToOvervoltageSelectedItem As SRTableRow

        Public Property L2DueToOvervoltageSelectedItem As SRTableRow Implements IZoneViewModel.L2DueToOvervoltageSelectedItem
            Get
                Return _l2DueToOvervoltageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Feeds Lo2, which calculator slot 4 also writes.
                If SetPropertyValue(_l2DueToOvervoltageSelectedItem, value, Function() L2DueToOvervoltageSelectedItem, _undoService, True) Then
                    _srZone.L2DueToOvervoltage = _l2DueToOvervoltageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lo2 = _l2DueToOvervoltageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L2DueToOvervoltageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l2DueToOvervoltageTable As SRTable
        Public ReadOnly Property L2DueToOvervoltageTable As SRTable Implements IZoneViewModel.L2DueToOvervoltageTable
            Get
                Return _l2DueToOvervoltageTable
            End Get
        End Property

        Dim _l3DueToFireOrPhysicalDamageSelectedItem As SRTableRow

        Public Property L3DueToFireOrPhysicalDamageSelectedItem As SRTableRow Implements IZoneViewModel.L3DueToFireOrPhysicalDamageSelectedItem
            Get
                Return _l3DueToFireOrPhysicalDamageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Feeds Lf3, which calculator slot 5 also writes.
                If SetPropertyValue(_l3DueToFireOrPhysicalDamageSelectedItem, value, Function() L3DueToFireOrPhysicalDamageSelectedItem, _undoService, True) Then
                    _srZone.L3DueToFireOrPhysicalDamage = _l3DueToFireOrPhysicalDamageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        Lf3 = _l3DueToFireOrPhysicalDamageSelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L3DueToFireOrPhysicalDamageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l3DueToFireOrPhysicalDamageTable As SRTable
        Public ReadOnly Property L3DueToFireOrPhysicalDamageTable As SRTable Implements IZoneViewModel.L3DueToFireOrPhysicalDamageTable
            Get
                Return _l3DueToFireOrPhysicalDamageTable
            End Get
        End Property

        Dim _l4DueToFireOrPhysicalDamageSelectedItem As SRTableRow


        Public Property L4DueToFireOrPhysicalDamageSelectedItem As SRTableRow Implements IZoneViewModel.L4DueToFireOrPhysicalDamageSelectedItem
            Get
                Return _l4DueToFireOrPhysicalDamageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' The row value goes straight into the zone's Lf4. The Lf4 property's setter
                ' discards input, so this selection is its only writer here.
                If SetPropertyValue(_l4DueToFireOrPhysicalDamageSelectedItem, value, Function() L4DueToFireOrPhysicalDamageSelectedItem, _undoService, True) Then
                    _srZone.L4DueToFireOrPhysicalDamage = _l4DueToFireOrPhysicalDamageSelectedItem.Index
                    _srZone.Lf4 = _l4DueToFireOrPhysicalDamageSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L4DueToFireOrPhysicalDamageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l4DueToFireOrPhysicalDamageTable As SRTable
        Public ReadOnly Property L4DueToFireOrPhysicalDamageTable As SRTable Implements IZoneViewModel.L4DueToFireOrPhysicalDamageTable
            Get
                Return _l4DueToFireOrPhysicalDamageTable
            End Get
        End Property

        Public Property Lf4 As Double Implements IZoneViewModel.Lf4
            Get
                Return _srZone.Lf4
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _l4DueToOvervoltageSelectedItem As SRTableRow

        Public Property L4DueToOvervoltageSelectedItem As SRTableRow Implements IZoneViewModel.L4DueToOvervoltageSelectedItem
            Get
                Return _l4DueToOvervoltageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' The row value goes straight into the zone's Lo4, which its view model property
                ' exposes read-only in effect.
                If SetPropertyValue(_l4DueToOvervoltageSelectedItem, value, Function() L4DueToOvervoltageSelectedItem, _undoService, True) Then
                    _srZone.L4DueToOvervoltage = _l4DueToOvervoltageSelectedItem.Index
                    _srZone.Lo4 = _l4DueToOvervoltageSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L4DueToOvervoltageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l4DueToOvervoltageTable As SRTable
        Public ReadOnly Property L4DueToOvervoltageTable As SRTable Implements IZoneViewModel.L4DueToOvervoltageTable
            Get
                Return _l4DueToOvervoltageTable
            End Get
        End Property

        Public Property Lo4 As Double Implements IZoneViewModel.Lo4
            Get
                Return _srZone.Lo4
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _l4DueToSpecialHazardSelectedItem As SRTableRow

        Public Property L4DueToSpecialHazardSelectedItem As SRTableRow Implements IZoneViewModel.L4DueToSpecialHazardSelectedItem
            Get
                Return _l4DueToSpecialHazardSelectedItem
            End Get
            Set(value As SRTableRow)
                ' The row value goes straight into the zone's hZ4, in the same way as the L1
                ' special hazard selection.
                If SetPropertyValue(_l4DueToSpecialHazardSelectedItem, value, Function() L4DueToSpecialHazardSelectedItem, _undoService, True) Then
                    _srZone.L4DueToSpecialHazard = _l4DueToSpecialHazardSelectedItem.Index
                    _srZone.hZ4 = _l4DueToSpecialHazardSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L4DueToSpecialHazardSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l4DueToSpecialHazardTable As SRTable
        Public ReadOnly Property L4DueToSpecialHazardTable As SRTable Implements IZoneViewModel.L4DueToSpecialHazardTable
            Get
                Return _l4DueToSpecialHazardTable
            End Get
        End Property

        Public Property hZ4 As Double Implements IZoneViewModel.hZ4
            Get
                Return _srZone.hZ4
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _l4DueToStepAndTouchVoltageSelectedItem As SRTableRow

        Public Property L4DueToStepAndTouchVoltageSelectedItem As SRTableRow Implements IZoneViewModel.L4DueToStepAndTouchVoltageSelectedItem
            Get
                Return _l4DueToStepAndTouchVoltageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' The row value goes straight into the zone's Lt4; the Lt4 setter discards input.
                If SetPropertyValue(_l4DueToStepAndTouchVoltageSelectedItem, value, Function() L4DueToStepAndTouchVoltageSelectedItem, _undoService, True) Then
                    _srZone.L4DueToStepAndTouchVoltage = _l4DueToStepAndTouchVoltageSelectedItem.Index
                    _srZone.Lt4 = _l4DueToStepAndTouchVoltageSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() L4DueToStepAndTouchVoltageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _l4DueToStepAndTouchVoltageTable As SRTable
        Public ReadOnly Property L4DueToStepAndTouchVoltageTable As SRTable Implements IZoneViewModel.L4DueToStepAndTouchVoltageTable
            Get
                Return _l4DueToStepAndTouchVoltageTable
            End Get
        End Property

        Public Property Lt4 As Double Implements IZoneViewModel.Lt4
            Get
                Return _srZone.Lt4
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _riskOfFireOrPhysicalDamageSelectedItem As SRTableRow

        Public Property RiskOfFireOrPhysicalDamageSelectedItem As SRTableRow Implements IZoneViewModel.RiskOfFireOrPhysicalDamageSelectedItem
            Get
                Return _riskOfFireOrPhysicalDamageSelectedItem
            End Get
            Set(value As SRTableRow)
                ' After the index is stored, and outside undo replay, the row value is copied to
                ' rf. For rows that disable the fire protection control, the fire protection
                ' choice is then reset to row 0, which in turn rewrites rp. Those rows are row 4
                ' under standards 0 and 1, and rows 1 to 3 otherwise. For example, under standard
                ' 2, picking row 2 sets rf from that row and forces row 0 for fire protection. The
                ' test reads the zone index just written, which equals the new row's Index.
                If SetPropertyValue(_riskOfFireOrPhysicalDamageSelectedItem, value, Function() RiskOfFireOrPhysicalDamageSelectedItem, _undoService, True) Then
                    _srZone.RiskOfFireOrPhysicalDamage = _riskOfFireOrPhysicalDamageSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        rf = _riskOfFireOrPhysicalDamageSelectedItem.Value

                        Select Case Standard
                            Case 0, 1
                                Select Case _srZone.RiskOfFireOrPhysicalDamage
                                    Case 4
                                        FireProtectionSystemSelectedItem = FireProtectionSystemTable.SRTableRows(0)

                                End Select
                            Case Else

                                Select Case _srZone.RiskOfFireOrPhysicalDamage
                                    Case 1, 2, 3
                                        FireProtectionSystemSelectedItem = FireProtectionSystemTable.SRTableRows(0)
                                End Select

                        End Select


                    End If
                    ' Reached only after any cascade into the fire protection choice has finished.
                    _undoService.EndChangeSetBatch()

                    RaisePropertyChanged(Function() RiskOfFireOrPhysicalDamageSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _riskOfFireOrPhysicalDamageTable As SRTable
        Public ReadOnly Property RiskOfFireOrPhysicalDamageTable As SRTable Implements IZoneViewModel.RiskOfFireOrPhysicalDamageTable
            Get
                Return _riskOfFireOrPhysicalDamageTable
            End Get
        End Property

        Dim _shieldAtZoneBoundarySelectedItem As SRTableRow

        Public Property ShieldAtZoneBoundarySelectedItem As SRTableRow Implements IZoneViewModel.ShieldAtZoneBoundarySelectedItem
            Get
                Return _shieldAtZoneBoundarySelectedItem
            End Get
            Set(value As SRTableRow)
                ' Copies the row value into KS2 outside undo replay. When the row is marked
                ' UserSpecified and the case has more than one zone, KS2 is also directly
                ' editable; see KS2Enabled.
                If SetPropertyValue(_shieldAtZoneBoundarySelectedItem, value, Function() ShieldAtZoneBoundarySelectedItem, _undoService, True) Then
                    _srZone.ShieldAtZoneBoundary = _shieldAtZoneBoundarySelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        KS2 = _shieldAtZoneBoundarySelectedItem.Value
                    End If
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() ShieldAtZoneBoundarySelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _shieldAtZoneBoundaryTable As SRTable
        Public ReadOnly Property ShieldAtZoneBoundaryTable As SRTable Implements IZoneViewModel.ShieldAtZoneBoundaryTable
            Get
                Return _shieldAtZoneBoundaryTable
            End Get
        End Property

        Dim _typeOfSoilOrFloorSelectedItem As SRTableRow

        Public Property TypeOfSoilOrFloorSelectedItem As SRTableRow Implements IZoneViewModel.TypeOfSoilOrFloorSelectedItem
            Get
                Return _typeOfSoilOrFloorSelectedItem
            End Get
            Set(value As SRTableRow)
                ' The row value goes straight into the zone's ru; the ru property's setter
                ' discards input.
                If SetPropertyValue(_typeOfSoilOrFloorSelectedItem, value, Function() TypeOfSoilOrFloorSelectedItem, _undoService, True) Then
                    _srZone.TypeOfSoilOrFloor = _typeOfSoilOrFloorSelectedItem.Index
                    _srZone.ru = _typeOfSoilOrFloorSelectedItem.Value
                    _undoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() TypeOfSoilOrFloorSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _typeOfSoilOrFloorTable As SRTable
        Public ReadOnly Property TypeOfSoilOrFloorTable As SRTable Implements IZoneViewModel.TypeOfSoilOrFloorTable
            Get
                Return _typeOfSoilOrFloorTable
            End Get
        End Property

        Public Property ru As Double Implements IZoneViewModel.ru
            Get
                ' Read-only in effect; changed only through the soil or floor selection.
                Return _srZone.ru
            End Get
            Set(value As Double)

            End Set
        End Property

        Dim _zoneLocationSelectedItem As SRTableRow

        Public Property ZoneLocationSelectedItem As SRTableRow Implements IZoneViewModel.ZoneLocationSelectedItem
            Get
                Return _zoneLocationSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Picking location row 1 outside undo replay clears all three PTU flags through
                ' their undoable setters, before the batch ends. When the zone reports its
                ' location changing, the "Zone.ZoneLocation" key refreshes ruLabel.
                If SetPropertyValue(_zoneLocationSelectedItem, value, Function() ZoneLocationSelectedItem, _undoService, True) Then
                    _srZone.ZoneLocation = _zoneLocationSelectedItem.Index
                    If Not _undoService.IsUndoingOrRedoing Then
                        If value.Index = 1 Then
                            InsulationOfExposedConductorPTU = False
                            WarningNoticesPTU = False
                            PhysicalRestrictionsPTU = False
                        End If
                    End If
                    _undoService.EndChangeSetBatch()

                    RaisePropertyChanged(Function() ZoneLocationSelectedItem)
                End If
            End Set
        End Property

        Private ReadOnly _zoneLocationTable As SRTable
        Public ReadOnly Property ZoneLocationTable As SRTable Implements IZoneViewModel.ZoneLocationTable
            Get
                Return _zoneLocationTable
            End Get
        End Property

        Public ReadOnly Property KS2Enabled As Boolean Implements IZoneViewModel.KS2Enabled
            Get
                ' VB's And evaluates both operands, so the selected shield row is read even when
                ' the case has only one zone.
                Return ShieldEnabled And ShieldAtZoneBoundarySelectedItem.UserSpecified
            End Get
        End Property

    End Class

End Namespace
