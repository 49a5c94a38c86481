' Presents one zone's protection measures and the resulting probabilities for editing. Each
' boolean measure writes straight into the zone's Protection object, records its old and new
' values with the undo service, and raises change events. These events cover the measure, its
' matching sub-probability, the total, and the None flag, since all of them are read from that
' same object. Setting None or NonePTU to True clears the related measures inside one undo batch,
' so a single undo restores them all. Change events from the zone, its Protection and its case are
' forwarded to the base class with a prefix naming their source. The caption is built from a
' localised "Zone" word, the zone number and the identification.
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Infrastructure.Localisation
Imports MonitoredUndo

Namespace ViewModels

    Public Class ProtectionZoneViewModel
        Inherits ViewModelBase
        Implements IProtectionZoneViewModel
        Implements ISupportsUndo

        Private ReadOnly _SRZone As SRZone
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private _IsSelected As Boolean
        ''' <summary>
        ''' Starts as "Zone" and is replaced by the localised text in InitaliseResourceStrings; if
        ''' the lookup throws, "Zone" remains.
        ''' </summary>
        Private ProtectionZoneViewModel_Zone As String = "Zone"

        Public Sub New(SRZone As SRZone, UndoService As IUndoService, ResourceManagerService As IResourceManagerService)
            _SRZone = SRZone
            _UndoService = UndoService
            _ResourceManagerService = ResourceManagerService
            ' Handlers are attached before the resource string is read; neither step depends on
            ' the other.
            Addhandlers()
            InitaliseResourceStrings()
        End Sub

        Public Property IsSelected As Boolean Implements IProtectionZoneViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                If _IsSelected <> value Then
                    _IsSelected = value
                    ' Selection is view state only, so it is not recorded with the undo service.
                    RaisePropertyChanged("IsSelected")
                End If
            End Set
        End Property

        Public Property Identification As String Implements IProtectionZoneViewModel.Identification
            Get
                Return _SRZone.Identification
            End Get
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so switching between them
                ' records no undo entry and raises no event.
                If _SRZone.Identification <> value Then
                    _UndoService.OnChanging(Me, "Identification", _SRZone.Identification, value)
                    _SRZone.Identification = value
                    RaisePropertyChanged("Identification")
                End If
            End Set
        End Property

        Public Property None As Boolean Implements IProtectionZoneViewModel.None
            Get
                Return _SRZone.Protection.None
            End Get
            Set(value As Boolean)
                ' Only a change to True is acted on; setting False, or True when None is already
                ' True, does nothing. The None value itself is not written here. After the four
                ' measures are cleared, the getter reads whatever Protection.None then reports.
                If value And (_SRZone.Protection.None <> value) Then
                    _UndoService.BeginChangeSetBatch("None", True)
                    ' Each assignment goes through the property setter, so each measure records
                    ' its own undo entry inside the batch and raises its own events.
                    InsulationOfExposedConductor = False
                    EffectiveSoilEquipotentialization = False
                    WarningNotices = False
                    PhysicalRestrictions = False
                    _UndoService.EndChangeSetBatch()
                    RaisePropertyChanged("None")
                End If
            End Set
        End Property

        Public Property InsulationOfExposedConductor As Boolean Implements IProtectionZoneViewModel.InsulationOfExposedConductor
            Get
                Return _SRZone.Protection.InsulationOfExposedConductor
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.InsulationOfExposedConductor <> value Then
                    _UndoService.OnChanging(Me, "InsulationOfExposedConductor", _SRZone.Protection.InsulationOfExposedConductor, value)
                    _SRZone.Protection.InsulationOfExposedConductor = value
                    RaisePropertyChanged("InsulationOfExposedConductor")
                    ' PAb is the part of PA tied to this measure. PA and None are raised as well
                    ' because their getters read from the same Protection object.
                    RaisePropertyChanged("PAb")
                    RaisePropertyChanged("PA")
                    RaisePropertyChanged("None")
                End If
            End Set
        End Property


        Public Property EffectiveSoilEquipotentialization As Boolean Implements IProtectionZoneViewModel.EffectiveSoilEquipotentialization
            Get
                Return _SRZone.Protection.EffectiveSoilEquipotentialization
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.EffectiveSoilEquipotentialization <> value Then
                    _UndoService.OnChanging(Me, "EffectiveSoilEquipotentialization", _SRZone.Protection.EffectiveSoilEquipotentialization, value)
                    _SRZone.Protection.EffectiveSoilEquipotentialization = value
                    RaisePropertyChanged("EffectiveSoilEquipotentialization")
                    ' This measure maps to PAc; PA and None are raised for the same reason as in
                    ' the other measures.
                    RaisePropertyChanged("PAc")
                    RaisePropertyChanged("PA")
                    RaisePropertyChanged("None")

                End If
            End Set
        End Property

        Public Property WarningNotices As Boolean Implements IProtectionZoneViewModel.WarningNotices
            Get
                Return _SRZone.Protection.WarningNotices
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.WarningNotices <> value Then
                    _UndoService.OnChanging(Me, "WarningNotices", _SRZone.Protection.WarningNotices, value)
                    _SRZone.Protection.WarningNotices = value
                    RaisePropertyChanged("WarningNotices")
                    ' This measure maps to PAd.
                    RaisePropertyChanged("PAd")
                    RaisePropertyChanged("PA")
                    RaisePropertyChanged("None")
                End If
            End Set
        End Property

        Public Property PhysicalRestrictions As Boolean Implements IProtectionZoneViewModel.PhysicalRestrictions
            Get
                Return _SRZone.Protection.PhysicalRestrictions
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.PhysicalRestrictions <> value Then
                    _UndoService.OnChanging(Me, "PhysicalRestrictions", _SRZone.Protection.PhysicalRestrictions, value)
                    _SRZone.Protection.PhysicalRestrictions = value
                    RaisePropertyChanged("PhysicalRestrictions")
                    ' This measure maps to PAe.
                    RaisePropertyChanged("PAe")
                    RaisePropertyChanged("PA")
                    RaisePropertyChanged("None")
                End If
            End Set
        End Property

        Public Property CostOfShockProtection As Double Implements IProtectionZoneViewModel.CostOfShockProtection
            Get
                Return _SRZone.CostOfShockProtection
            End Get
            Set(value As Double)
                ' SetPropertyValue writes into the zone's CostOfShockProtection with undo
                ' recording; the event is raised only when it reports a change.
                If SetPropertyValue(Of Double)(_SRZone.CostOfShockProtection, value, Function() CostOfShockProtection, _UndoService, False) Then
                    RaisePropertyChanged(Function() CostOfShockProtection)
                End If
            End Set
        End Property

        '************************************************************************************

        '                               Probabilities for PTU

        '************************************************************************************

        Public Property NonePTU As Boolean Implements IProtectionZoneViewModel.NonePTU
            Get
                Return _SRZone.Protection.NonePTU
            End Get
            Set(value As Boolean)
                ' As with None, only a change to True acts. It clears the three PTU measures in
                ' one undo batch; there is no PTU counterpart of EffectiveSoilEquipotentialization
                ' to clear.
                If value And (_SRZone.Protection.NonePTU <> value) Then
                    _UndoService.BeginChangeSetBatch("NonePTU", True)
                    InsulationOfExposedConductorPTU = False
                    WarningNoticesPTU = False
                    PhysicalRestrictionsPTU = False
                    _UndoService.EndChangeSetBatch()
                    RaisePropertyChanged("NonePTU")
                End If
            End Set
        End Property

        Public Property InsulationOfExposedConductorPTU As Boolean Implements IProtectionZoneViewModel.InsulationOfExposedConductorPTU
            Get
                Return _SRZone.Protection.InsulationOfExposedConductorPTU
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.InsulationOfExposedConductorPTU <> value Then
                    _UndoService.OnChanging(Me, "InsulationOfExposedConductorPTU", _SRZone.Protection.InsulationOfExposedConductorPTU, value)
                    _SRZone.Protection.InsulationOfExposedConductorPTU = value
                    RaisePropertyChanged("InsulationOfExposedConductorPTU")
                    ' The PTU measures map to PTUb, PTUc and PTUd in turn; PTU and NonePTU are
                    ' raised because they read from the same Protection object.
                    RaisePropertyChanged("PTUb")
                    RaisePropertyChanged("PTU")
                    RaisePropertyChanged("NonePTU")
                End If
            End Set
        End Property

        Public Property WarningNoticesPTU As Boolean Implements IProtectionZoneViewModel.WarningNoticesPTU
            Get
                Return _SRZone.Protection.WarningNoticesPTU
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.WarningNoticesPTU <> value Then
                    _UndoService.OnChanging(Me, "WarningNoticesPTU", _SRZone.Protection.WarningNoticesPTU, value)
                    _SRZone.Protection.WarningNoticesPTU = value
                    RaisePropertyChanged("WarningNoticesPTU")
                    ' WarningNoticesPTU maps to PTUc.
                    RaisePropertyChanged("PTUc")
                    RaisePropertyChanged("PTU")
                    RaisePropertyChanged("NonePTU")
                End If
            End Set
        End Property

        Public Property PhysicalRestrictionsPTU As Boolean Implements IProtectionZoneViewModel.PhysicalRestrictionsPTU
            Get
                Return _SRZone.Protection.PhysicalRestrictionsPTU
            End Get
            Set(value As Boolean)
                If _SRZone.Protection.PhysicalRestrictionsPTU <> value Then
                    _UndoService.OnChanging(Me, "PhysicalRestrictionsPTU", _SRZone.Protection.PhysicalRestrictionsPTU, value)
                    _SRZone.Protection.PhysicalRestrictionsPTU = value
                    RaisePropertyChanged("PhysicalRestrictionsPTU")
                    ' PhysicalRestrictionsPTU maps to PTUd.
                    RaisePropertyChanged("PTUd")
                    RaisePropertyChanged("PTU")
                    RaisePropertyChanged("NonePTU")
                End If
            End Set
        End Property

        Public Property PTU As Double Implements IProtectionZoneViewModel.PTU
            Get
                ' The PTU probabilities are read-only from the view's side; their values come from
                ' the zone's Protection object.
                Return _SRZone.Protection.PTU
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PTUb As Double Implements IProtectionZoneViewModel.PTUb
            Get
                Return _SRZone.Protection.PTUb
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PTUc As Double Implements IProtectionZoneViewModel.PTUc
            Get
                Return _SRZone.Protection.PTUc
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PTUd As Double Implements IProtectionZoneViewModel.PTUd
            Get
                Return _SRZone.Protection.PTUd
            End Get
            Set(value As Double)

            End Set
        End Property

        '************************************************************************************

        '                               Probabilities for PA

        '************************************************************************************

        Public Property PA As Double Implements IProtectionZoneViewModel.PA
            Get
                ' The PA probabilities are likewise read from Protection, and the measure setters
                ' above raise their change events.
                Return _SRZone.Protection.PA
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PAb As Double Implements IProtectionZoneViewModel.PAb
            Get
                Return _SRZone.Protection.PAb
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PAc As Double Implements IProtectionZoneViewModel.PAc
            Get
                Return _SRZone.Protection.PAc
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PAd As Double Implements IProtectionZoneViewModel.PAd
            Get
                Return _SRZone.Protection.PAd
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property PAe As Double Implements IProtectionZoneViewModel.PAe
            Get
                Return _SRZone.Protection.PAe
            End Get
            Set(value As Double)

            End Set
        End Property

        Private Sub InitaliseResourceStrings()

            Try
                ' Any failure in the lookup is caught, leaving the default "Zone" text in place.
                ProtectionZoneViewModel_Zone = _ResourceManagerService.GetResourceString("CoreStrings", "ProtectionZoneViewModel_Zone")
            Catch ex As Exception

            End Try


        End Sub

        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            ' Undo entries recorded by this view model are grouped under the undo service's token.
            Return _UndoService.UndoToken
        End Function

        Public ReadOnly Property Caption As String Implements IProtectionZoneViewModel.Caption
            Get
                ' Len returns 0 for Nothing as well as for "". Example: zone 2 with identification
                ' "Hall" gives "Zone 2 - Hall", and zone 2 without one gives "Zone 2".
                If Len(_SRZone.Identification) > 0 Then
                    Return ProtectionZoneViewModel_Zone & " " & CStr(_SRZone.ZoneNo) & " - " & _SRZone.Identification
                Else
                    Return ProtectionZoneViewModel_Zone & " " & CStr(_SRZone.ZoneNo)
                End If

            End Get
        End Property

        Private Sub SRZone_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            ' Forwarded names carry a prefix ("Zone.", "Protection." or "SRCase."), so the same
            ' property name raised by different sources stays distinct.
            RaiseDependentPropertyChangedEvents("Zone." & e.PropertyName)

        End Sub

        Private Sub SRProtection_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            RaiseDependentPropertyChangedEvents("Protection." & e.PropertyName)

        End Sub

        Private Sub SRCase_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)

        End Sub

        ''' <summary>
        ''' All three hooks sit in one Try. If SRCase is Nothing, the last line throws, after the
        ''' zone and protection handlers are attached.
        ''' </summary>
        Private Sub Addhandlers()

            Try
                AddHandler _SRZone.PropertyChanged, AddressOf SRZone_PropertyChanged
                AddHandler _SRZone.Protection.PropertyChanged, AddressOf SRProtection_PropertyChanged
                AddHandler _SRZone.SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
            Catch ex As Exception

            End Try

        End Sub

        Public ReadOnly Property Standard As Integer Implements IProtectionZoneViewModel.Standard
            Get
                Try
                    ' Any failure reading the case or project yields 0.
                    Return _SRZone.SRCase.SRProject.Standard
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        Public ReadOnly Property PTUEnabled As Boolean Implements IProtectionZoneViewModel.PTUEnabled
            Get
                Try
                    ' PTU inputs apply only to zones located inside. A failure to read the
                    ' location disables them.
                    Return _SRZone.ZoneLocation = enuZoneLocation.Inside
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Public ReadOnly Property ConsiderR4 As Boolean Implements IProtectionZoneViewModel.ConsiderR4
            Get
                ' Reads through the zone's case with no fallback, unlike Standard.
                Return _SRZone.SRCase.ConsiderR4
            End Get
        End Property

    End Class

End Namespace
