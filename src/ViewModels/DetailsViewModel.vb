' Shows how a case's risk breaks down, as a DataTable with one row per risk component, a Total
' column holding the case-level figure and one Double column per zone. The case comes from the
' DetailsRegion context at construction and later from CaseSelectedEvent. Assigning it hooks its
' PropertyChanged, raises dependent notifications and rebuilds the table. InitaliseDataTable lays
' out the columns and rows, and UpdateValues then writes values by row position, so both must walk
' the Consider flags, lines and zones in the same order. Structural changes rebuild the table,
' other changes only rewrite values, and ValuesUpdated fires after each pass.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.Modules.Core.Helpers
Imports StrikeRisk.Infrastructure.Interfaces
Imports System.ComponentModel
Imports Prism.Mvvm
Imports Prism.Events
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Localisation
Imports Prism.Regions

Namespace ViewModels
    ''' <summary>
    ''' The case-level properties carry DependsUpon names that match the strings this class passes
    ''' to RaiseDependentPropertyChangedEvents: "SRCase" from the SRCase setter,
    ''' "SRCase.&lt;name&gt;" from SRCase_PropertyChanged and "SettingsService.&lt;name&gt;" from
    ''' SettingChanged.
    ''' </summary>
    Public Class DetailsViewModel : Inherits ModelBase : Implements IDetailsViewModel
        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _SettingsService As ISettingsService
        Private ReadOnly _RegionManager As IRegionManager

        ''' <summary>
        ''' Replaced by a new instance on every rebuild, so the column and row layout always matches
        ''' the case as it stood at that rebuild. It stays Nothing until a non-null case has been
        ''' assigned.
        ''' </summary>
        Private _DetailsDataTable As DetailsDataTable

        ''' <summary>
        ''' Returns whichever table instance is current, so a caller that holds an older reference
        ''' keeps the table from before the last rebuild.
        ''' </summary>
        Public ReadOnly Property DetailsDataTable As DataTable Implements IDetailsViewModel.DetailsDataTable
            Get
                Return _DetailsDataTable
            End Get
        End Property

        ''' <summary>
        ''' Kept so that resubscribing can first remove the earlier subscription instead of adding a
        ''' second one.
        ''' </summary>
        Private CaseSelectedEventToken As SubscriptionToken
        ''' <summary>
        ''' The subscription token that is received when the ProjectOpenEvent is subscribed to.
        ''' </summary>
        Private ReadOnly ProjectOpenEventToken As SubscriptionToken
        ''' <summary>
        ''' The subscription token that is received when the ProjectNewEvent is subscribed to.
        ''' </summary>
        Private ReadOnly ProjectNewEventToken As SubscriptionToken
        ''' <summary>
        ''' The subscription token that is received when the ProjectCloseEvent is subscribed to.
        ''' </summary>
        Private ReadOnly ProjectCloseEventToken As SubscriptionToken
        ''' <summary>
        ''' Kept for the same reason as CaseSelectedEventToken: a repeat subscribe first
        ''' unsubscribes the old token.
        ''' </summary>
        Private PropertyChangedEventToken As SubscriptionToken

        ''' <summary>
        ''' These captions fill the Risk column, and every row of one risk, whether case-level or
        ''' per line, shares the same caption.
        ''' </summary>
        Private Const R1_CAPTION As String = "R1 - Risk of loss of human life"
        Private Const R2_CAPTION As String = "R2 - Risk of loss of service to the public"
        Private Const R3_CAPTION As String = "R3 - Risk of loss of cultural heritage"
        Private Const R4_CAPTION As String = "R4 - Risk of loss of economic value"

        Public Sub New(EventAggregator As IEventAggregator, ResourceManagerService As IResourceManagerService, SettingsService As ISettingsService, RegionManager As IRegionManager)
            Try
                _EventAggregator = EventAggregator
                _ResourceManagerService = ResourceManagerService
                _SettingsService = SettingsService
                _RegionManager = RegionManager
                ' Must come before the case is assigned, because assigning the case builds the
                ' table, and the column headers and line labels use these strings.
                InitaliseResourceStrings()
                ' Assigning through the property, not the field, hooks the case's PropertyChanged
                ' and builds the first table from the region's context.
                SRCase = CType(_RegionManager.Regions("DetailsRegion").Context, SRCase)

                SubscribeToEvents()

                ' Colour settings arrive through this handler, not through the event aggregator.
                AddHandler _SettingsService.SettingChanged, AddressOf SettingChanged
            Catch ex As Exception
            End Try
        End Sub

        Private _SRCase As SRCase
        <DependsUpon("SRCase")>
        <DependsUpon("SRCase.R1Tolerable")>
        Public ReadOnly Property R1Tolerable() As Double Implements IDetailsViewModel.R1Tolerable
            Get
                ' With no case selected, each tolerable limit reads as 0.
                Return If(_SRCase Is Nothing, 0, _SRCase.R1Tolerable)
            End Get
        End Property
        <DependsUpon("SRCase")>
        <DependsUpon("SRCase.R2Tolerable")>
        Public ReadOnly Property R2Tolerable() As Double Implements IDetailsViewModel.R2Tolerable
            Get
                Return If(_SRCase Is Nothing, 0, _SRCase.R2Tolerable)
            End Get
        End Property
        <DependsUpon("SRCase")>
        <DependsUpon("SRCase.R3Tolerable")>
        Public ReadOnly Property R3Tolerable() As Double Implements IDetailsViewModel.R3Tolerable
            Get
                Return If(_SRCase Is Nothing, 0, _SRCase.R3Tolerable)
            End Get
        End Property
        <DependsUpon("SRCase")>
        <DependsUpon("SRCase.R4Tolerable")>
        Public ReadOnly Property R4Tolerable() As Double Implements IDetailsViewModel.R4Tolerable
            Get
                Return If(_SRCase Is Nothing, 0, _SRCase.R4Tolerable)
            End Get
        End Property
        ''' <summary>
        ''' Re-announced when SettingChanged receives "ExcessiveRiskColour" and passes
        ''' "SettingsService.ExcessiveRiskColour" on.
        ''' </summary>
        <DependsUpon("SettingsService.ExcessiveRiskColour")>
        Public ReadOnly Property ExcessiveRiskColour() As String Implements IDetailsViewModel.ExcessiveRiskColour
            Get
                Return _SettingsService.ExcessiveRiskColour
            End Get
        End Property
        <DependsUpon("SettingsService.TolerableRiskColour")>
        Public ReadOnly Property TolerableRiskColour() As String Implements IDetailsViewModel.TolerableRiskColour
            Get
                Return _SettingsService.TolerableRiskColour
            End Get
        End Property

        ''' <summary>
        ''' Every assignment, even of the same case, rebuilds the whole table, because the layout
        ''' depends on the case's zones, lines and Consider flags.
        ''' </summary>
        Private Property SRCase As SRCase
            Get
                Return _SRCase
            End Get
            Set(value As SRCase)
                ' The old case is unhooked before the field is replaced, so its later changes no
                ' longer reach SRCase_PropertyChanged.
                If _SRCase IsNot Nothing Then
                    RemoveHandler _SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                End If
                _SRCase = value
                If _SRCase IsNot Nothing Then
                    AddHandler _SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                End If
                ' Notification comes before the rebuild, so bound properties such as the tolerable
                ' limits and CaseName update even if the table pass fails.
                RaiseDependentPropertyChangedEvents("SRCase")

                UpdateView(True)
            End Set
        End Property

        Private Sub SubscribeToEvents()
            SubscribeToCaseSelectedEvent()
            SubscribeToPropertyChangedEvent()
        End Sub

        Private Sub SubscribeToCaseSelectedEvent()
            Try
                Dim caseSelectedEvent = _EventAggregator.GetEvent(Of CaseSelectedEvent)
                If CaseSelectedEventToken IsNot Nothing Then
                    caseSelectedEvent.Unsubscribe(CaseSelectedEventToken)
                End If
                ' Prism delivers the message on the UI thread; passing False keeps only a weak
                ' reference to this subscriber, so the subscription alone does not keep the view
                ' model alive.
                CaseSelectedEventToken = caseSelectedEvent.Subscribe(AddressOf OnCaseSelectedEvent, ThreadOption.UIThread, False)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub SubscribeToPropertyChangedEvent()
            Dim PropertyChangedEvent = _EventAggregator.GetEvent(Of PropertyChangedEvent)
            If PropertyChangedEventToken IsNot Nothing Then
                PropertyChangedEvent.Unsubscribe(PropertyChangedEventToken)
            End If
            ' Same pattern as the case-selected subscription: on the UI thread, held by a weak
            ' reference, replacing any earlier subscription.
            PropertyChangedEventToken = PropertyChangedEvent.Subscribe(AddressOf OnPropertyChangedEvent, ThreadOption.UIThread, False)
        End Sub

        ''' <summary>
        ''' Columns are 0 Risk, 1 Line, 2 Property Name, 3 Total and then 4 onward, one per zone in
        ''' Zones order. Case-level rows come first: 4 for R1, 3 for R2, 1 for R3 and 4 for R4. Then
        ''' each line repeats the same pattern, 12 rows per line when all four risks are considered.
        ''' With R1 and R3 only and one line, rows 0–3 are case R1, row 4 is case R3, rows 5–8 are
        ''' the line's R1 and row 9 is its R3, 10 rows in all.
        ''' </summary>
        Private Sub InitaliseDataTable()
            Try
                _DetailsDataTable = New DetailsDataTable(Me)

                AddColumn(DetailsViewModel_Risk)
                AddColumn(DetailsViewModel_Line)
                AddColumn(DetailsViewModel_PropertyName)
                AddDoubleColumn(DetailsViewModel_Total)
                ' Zone columns are named from ZoneNo, so two zones with the same number give a
                ' duplicate name; Columns.Add then throws, AddDoubleColumn swallows it, and that
                ' zone has no column.
                For Each Zone In _SRCase.Zones
                    AddDoubleColumn(DetailsViewModel_Zone & " " & Zone.ZoneNo)
                Next

                If _SRCase.ConsiderR1 Then
                    AddRow(R1_CAPTION, "", "RA R1")
                    AddRow(R1_CAPTION, "", "RB R1")
                    AddRow(R1_CAPTION, "", "RC R1")
                    AddRow(R1_CAPTION, "", "RM R1")
                End If

                If _SRCase.ConsiderR2 Then
                    AddRow(R2_CAPTION, "", "RB R2")
                    AddRow(R2_CAPTION, "", "RC R2")
                    AddRow(R2_CAPTION, "", "RM R2")
                End If

                If _SRCase.ConsiderR3 Then
                    AddRow(R3_CAPTION, "", "RB R3")
                End If

                If _SRCase.ConsiderR4 Then
                    AddRow(R4_CAPTION, "", "RA R4")
                    AddRow(R4_CAPTION, "", "RB R4")
                    AddRow(R4_CAPTION, "", "RC R4")
                    AddRow(R4_CAPTION, "", "RM R4")
                End If

                ' Line rows carry the line label in column 1, and case-level rows leave it empty.
                For Each line In _SRCase.Lines
                    Dim Name = DetailsViewModel_Line & " " & line.LineNo
                    If Len(line.Identification) > 0 Then
                        Name = Name & " - " & line.Identification
                    End If

                    If _SRCase.ConsiderR1 Then
                        AddRow(R1_CAPTION, Name, "RU R1")
                        AddRow(R1_CAPTION, Name, "RV R1")
                        AddRow(R1_CAPTION, Name, "RW R1")
                        AddRow(R1_CAPTION, Name, "RZ R1")
                    End If

                    If _SRCase.ConsiderR2 Then
                        AddRow(R2_CAPTION, Name, "RV R2")
                        AddRow(R2_CAPTION, Name, "RW R2")
                        AddRow(R2_CAPTION, Name, "RZ R2")
                    End If

                    If _SRCase.ConsiderR3 Then
                        AddRow(R3_CAPTION, Name, "RV R3")
                    End If

                    If _SRCase.ConsiderR4 Then
                        AddRow(R4_CAPTION, Name, "RU R4")
                        AddRow(R4_CAPTION, Name, "RV R4")
                        AddRow(R4_CAPTION, Name, "RW R4")
                        AddRow(R4_CAPTION, Name, "RZ R4")
                    End If
                Next

            Catch ex As Exception
                ' The exception reaches UpdateValues, whose catch turns it into a failed pass.
                Throw ex
            End Try
        End Sub

        Private Sub AddColumn(columnName As String)
            Try
                ' A DataColumn created without a type holds strings, which suits the three text
                ' columns.
                Dim Col As New DataColumn
                Col.ColumnName = columnName
                _DetailsDataTable.Columns.Add(Col)
            Catch
            End Try
        End Sub

        Private Sub AddDoubleColumn(columnName As String)
            Try
                ' A Double column accepts DBNull, which NullIfExternal and NullIfInternal use to
                ' leave a cell blank.
                Dim Col As New DataColumn(columnName, Type.GetType("System.Double"))
                _DetailsDataTable.Columns.Add(Col)
            Catch
            End Try
        End Sub

        Private Sub AddRow(Risk As String, Line As String, PropertyName As String)
            Try
                ' Only the three text cells are filled; the Total and zone cells stay DBNull until
                ' UpdateValues writes them.
                Dim dr As DetailsDataRow = CType(_DetailsDataTable.NewRow(), DetailsDataRow)
                dr(0) = Risk
                dr(1) = Line
                dr(2) = PropertyName
                _DetailsDataTable.Rows.Add(dr)
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Async Sub whose result is discarded. The table work runs on the calling (UI) thread, so
        ''' two updates never write the bound table at once.
        ''' </summary>
        Private Async Sub UpdateView(Optional InitaliseTable As Boolean = False)
            ' UpdateValues runs synchronously inside UpdateValuesAsync, so the await completes at
            ' once and ValuesUpdated follows the finished pass, whether it succeeded or failed.
            Await UpdateValuesAsync(InitaliseTable)
            RaiseEvent ValuesUpdated()
        End Sub

        Private Async Function UpdateValuesAsync(Optional InitaliseTable As Boolean = False) As Task(Of Integer)
            ' The argument UpdateValues(InitaliseTable) is evaluated before Task.FromResult is
            ' called, so the work runs on the caller's thread and the task is already complete.
            Return Await Task.FromResult(UpdateValues(InitaliseTable))
        End Function

        ''' <summary>
        ''' Returns -1 after a full pass and 0 when there is no case or any step throws. Values are
        ''' written strictly by row position, so they land correctly only while the table was built
        ''' from the same Consider flags, lines and zones.
        ''' </summary>
        Private Function UpdateValues(Optional InitaliseTable As Boolean = False) As Integer
            Dim Row As Integer
            Try
                ' With no case, the table is neither built nor written, and any existing table
                ' keeps its old contents.
                If IsNothing(_SRCase) Then Return 0
                If InitaliseTable Then InitaliseDataTable()

                ' BeginLoadData suspends notifications, index maintenance and constraints until
                ' EndLoadData, so the many cell writes below are applied as one load.
                _DetailsDataTable.BeginLoadData()
                ' Column 3 is Total, filled from the case-level and per-line figures.
                Dim z As Integer = 3
                If _SRCase.ConsiderR1 Then
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R1RA) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R1RB) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R1RC) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R1RM) : Row += 1
                End If
                If _SRCase.ConsiderR2 Then
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R2RB) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R2RC) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R2RM) : Row += 1
                End If
                If _SRCase.ConsiderR3 Then
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R3RB) : Row += 1
                End If
                If _SRCase.ConsiderR4 Then
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R4RA) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R4RB) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R4RC) : Row += 1
                    _DetailsDataTable.Rows(Row).SetField(z, _SRCase.R4RM) : Row += 1
                End If

                ' LineIndex runs alongside the For Each, so _SRCase.Lines(LineIndex) is the same
                ' line as the loop variable.
                Dim LineIndex = 0
                For Each line In _SRCase.Lines
                    Dim Name = DetailsViewModel_Line & " " & line.LineNo
                    If Len(line.Identification) > 0 Then
                        Name = Name & " - " & line.Identification
                    End If

                    If _SRCase.ConsiderR1 Then
                        ' Column 1 is rewritten with the current label on every pass, so the label
                        ' follows changes to the line number.
                        _DetailsDataTable.Rows(Row).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 1).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 2).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 3).SetField(1, Name)

                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R1RU) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R1RV) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R1RW) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R1RZ) : Row += 1
                    End If
                    If _SRCase.ConsiderR2 Then
                        _DetailsDataTable.Rows(Row).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 1).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 2).SetField(1, Name)

                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R2RV) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R2RW) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R2RZ) : Row += 1
                    End If
                    If _SRCase.ConsiderR3 Then
                        _DetailsDataTable.Rows(Row).SetField(1, Name)

                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R3RV) : Row += 1
                    End If
                    If _SRCase.ConsiderR4 Then
                        _DetailsDataTable.Rows(Row).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 1).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 2).SetField(1, Name)
                        _DetailsDataTable.Rows(Row + 3).SetField(1, Name)

                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R4RU) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R4RV) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R4RW) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, _SRCase.Lines(LineIndex).R4RZ) : Row += 1
                    End If

                    LineIndex += 1
                Next

                ' Zone columns start at 4, right after Total, and z advances once per zone in the
                ' same Zones order used to create them.
                z = 4

                For Each Zone In _SRCase.Zones
                    ' Each zone column is written from the top row again, repeating the row walk
                    ' used for Total.
                    Row = 0
                    If _SRCase.ConsiderR1 Then
                        ' RA rows use NullIfInternal and every other row uses NullIfExternal, so
                        ' the two kinds of component blank out in different zone situations.
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfInternal(Zone.RAR1, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RBR1, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RCR1, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RMR1, Zone.ZoneLocation)) : Row += 1
                    End If
                    If _SRCase.ConsiderR2 Then
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RBR2, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RCR2, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RMR2, Zone.ZoneLocation)) : Row += 1
                    End If
                    If _SRCase.ConsiderR3 Then
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RBR3, Zone.ZoneLocation)) : Row += 1
                    End If
                    If _SRCase.ConsiderR4 Then
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfInternal(Zone.RAR4, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RBR4, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RCR4, Zone.ZoneLocation)) : Row += 1
                        _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RMR4, Zone.ZoneLocation)) : Row += 1
                    End If

                    ' Per-line zone values are indexed by the line's position, so zone k and line
                    ' i give the cell in column 4 + k on that line's rows.
                    LineIndex = 0
                    For Each line In _SRCase.Lines
                        If _SRCase.ConsiderR1 Then
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RUR1(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RVR1(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RWR1(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RZR1(LineIndex), Zone.ZoneLocation)) : Row += 1
                        End If
                        If _SRCase.ConsiderR2 Then
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RVR2(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RWR2(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RZR2(LineIndex), Zone.ZoneLocation)) : Row += 1
                        End If
                        If _SRCase.ConsiderR3 Then
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RVR3(LineIndex), Zone.ZoneLocation)) : Row += 1
                        End If
                        If _SRCase.ConsiderR4 Then
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RUR4(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RVR4(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RWR4(LineIndex), Zone.ZoneLocation)) : Row += 1
                            _DetailsDataTable.Rows(Row).SetField(z, NullIfExternal(Zone.RZR4(LineIndex), Zone.ZoneLocation)) : Row += 1
                        End If

                        LineIndex += 1
                    Next

                    z += 1
                Next
                ' Reached only after every zone column is filled; a pass that throws ends the load
                ' in the catch instead.
                _DetailsDataTable.EndLoadData()
                Return -1
            Catch e As Exception
                ' A failed pass still ends the load, so the table is not left in load mode.
                _DetailsDataTable?.EndLoadData()
                ' A mismatch between the layout and the case, such as a Consider flag that changed
                ' with no rebuild, makes a Rows(Row) index fail here. The cells written up to that
                ' point stay in the table.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' The value is kept only when ZoneLocation is InsideStructure. Any other location gives DBNull, which
        ''' leaves the cell empty; this works because the zone columns are typed Double.
        ''' </summary>
        Private Function NullIfExternal(Value As Double, ZoneLocation As Integer) As Object
            ' For example, a value of 1E-5 in a zone whose location is InsideStructure is kept,
            ' while the same value elsewhere shows as an empty cell.
            Return If(ZoneLocation = StrikeRisk.BusinessObjects.ZoneLocations.InsideStructure, Value, DBNull.Value)
        End Function

        ''' <summary>
        ''' This is the reverse of NullIfExternal. The value is blanked only when ZoneLocation is InsideStructure
        ''' and Standard is below 2, and is kept in every other case.
        ''' </summary>
        Private Function NullIfInternal(Value As Double, ZoneLocation As Integer) As Object
            ' For example, InsideStructure with Standard 1 gives DBNull, InsideStructure with
            ' Standard 2 keeps the value, and any other location keeps it whatever the Standard
            ' is. Standard reads 0 when there is no case, which also blanks inside zones.
            Return If(ZoneLocation = StrikeRisk.BusinessObjects.ZoneLocations.InsideStructure And Standard < 2, DBNull.Value, Value)
        End Function

        Private Sub SettingChanged(Setting As String)
            Try
                Select Case Setting
                    ' A colour change rebuilds the whole table and then raises ValuesUpdated;
                    ' ZeroRiskColour rebuilds too, though no property here depends on it.
                    Case "ExcessiveRiskColour", "TolerableRiskColour", "ZeroRiskColour"
                        UpdateView(True)
                End Select

                ' Runs for every setting, not only the colours, so any property marked DependsUpon
                ' "SettingsService.<setting>" is re-announced.
                RaiseDependentPropertyChangedEvents("SettingsService." & Setting)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' English defaults, kept for any string whose lookup is not reached because an earlier
        ''' lookup threw.
        ''' </summary>
        Private DetailsViewModel_Zone As String = "Zone"
        Private DetailsViewModel_Line As String = "Line"
        Private DetailsViewModel_Risk As String = "Risk"
        Private DetailsViewModel_Total As String = "Total"
        Private DetailsViewModel_PropertyName As String = "Property Name"
        Private Sub InitaliseResourceStrings()
            Try
                ' Lookups run in order, so if one throws, those before it are localised and the
                ' rest keep their defaults.
                DetailsViewModel_Zone = _ResourceManagerService.GetResourceString("CoreStrings", "DetailsViewModel_Zone")
                DetailsViewModel_Line = _ResourceManagerService.GetResourceString("CoreStrings", "DetailsViewModel_Line")
                DetailsViewModel_Risk = _ResourceManagerService.GetResourceString("CoreStrings", "DetailsViewModel_Risk")
                DetailsViewModel_Total = _ResourceManagerService.GetResourceString("CoreStrings", "DetailsViewModel_Total")
                DetailsViewModel_PropertyName = _ResourceManagerService.GetResourceString("CoreStrings", "DetailsViewModel_PropertyName")
            Catch ex As Exception
            End Try
        End Sub

        Private Sub OnCaseSelectedEvent(msg As CaseSelectedEventMessage)
            ' Goes through the setter, so selecting a case always unhooks the old one and
            ' rebuilds.
            SRCase = msg.SRCase
        End Sub

        Private Sub OnPropertyChangedEvent(msg As PropertyChangedEventMessage)
            Select Case msg.PropertyName
                ' These names change the layout (columns, rows or line labels), so the table is
                ' rebuilt before values are written.
                Case "Zones", "Lines", "Identification", "ConsiderR1", "ConsiderR2", "ConsiderR3", "ConsiderR4" : UpdateView(True)
                ' Selection changes alter neither the layout nor the values, so they are ignored.
                Case "SelectedTabIndex", "SelectedIndex"
                Case Else
                    ' Any other property name is taken as a value change: the table is kept and
                    ' every cell is written again.
                    UpdateView()
            End Select
        End Sub

        <DependsUpon("SRCase")>
        Public ReadOnly Property CaseName() As Object
            Get
                ' Returns an empty string when no case is selected.
                Return If(_SRCase Is Nothing, "", _SRCase.CaseName)
            End Get
        End Property

        Public Event ValuesUpdated As IDetailsViewModel.ValuesUpdatedEventHandler Implements IDetailsViewModel.ValuesUpdated
        Public ReadOnly Property Standard As Integer Implements IDetailsViewModel.Standard
            Get
                Try
                    If Not IsNothing(SRCase) Then
                        ' Reads 0 when there is no case, and also when reaching the project's
                        ' Standard throws, for example when the case has no project.
                        Return SRCase.SRProject.Standard
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Case changes are passed on with an "SRCase." prefix, so only properties declaring that
        ''' dependency, such as R1Tolerable for "SRCase.R1Tolerable", are re-announced.
        ''' </summary>
        Private Sub SRCase_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)
        End Sub
    End Class
End Namespace
