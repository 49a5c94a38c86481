Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Modules.Core.Services

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' One case of a project: environment, protection and its structures, lines and zones. Each
    ''' child added to a collection is given this case. The risk figures come from the calculator
    ''' of the project's standard.
    ''' </summary>
    Public Class SRCase
        Inherits ModelBase
        Implements ICloneable

        ''' <summary>
        ''' These collections are created once and exposed without setters, so the handlers attached
        ''' in New stay on them for the whole life of the case. During Clone, XmlSerializer fills
        ''' such get-only collections in place.
        ''' </summary>
        Private ReadOnly _Structures As New ObservableCollection(Of SRStructure)
        Private ReadOnly _Lines As New ObservableCollection(Of SRLine)
        Private ReadOnly _Zones As New ObservableCollection(Of SRZone)
        ''' <summary>
        ''' _Financial receives the refresh from ChildChanged. _SRProject is the owning project; it
        ''' is Nothing while the case stands alone and is left out of the XML form.
        ''' </summary>
        Private _Financial As SRFinancial
        Private _SRProject As SRProject
        ''' <summary>
        ''' The standard given by the builder, used while the case belongs to no project.
        ''' </summary>
        Friend _Standard As Integer

        ''' <summary>
        ''' The handlers are attached before anything can be added. As a result, every structure,
        ''' line and zone gets this case as its SRCase, including those added by CaseBuilder or by
        ''' XmlSerializer during Clone. Financial is set through its property so that the new
        ''' SRFinancial points back here too.
        ''' </summary>
        Public Sub New()
            AddHandler _Structures.CollectionChanged, AddressOf Children_CollectionChanged
            AddHandler _Lines.CollectionChanged, AddressOf Children_CollectionChanged
            AddHandler _Zones.CollectionChanged, AddressOf Children_CollectionChanged
            Financial = New SRFinancial()
        End Sub

        ''' <summary>
        ''' Text values start as empty strings rather than Nothing.
        ''' </summary>
        Private _CaseName As String = ""
        Private _Title As String = ""
        Private _CaseNote As String = ""
        Private _ConsiderR1 As Boolean
        Private _ConsiderR2 As Boolean
        Private _ConsiderR3 As Boolean
        Private _ConsiderR4 As Boolean
        Private _FlashDensityInputMode As Integer
        Private _FlashDensity As Double
        Private _Rho As Double
        Private _ServiceLineDensity As Integer
        Private _CE As Double
        Private _StructureShieldValue As Integer
        Private _KS1 As Double
        Private _MeshWidth As Integer
        Private _LightningProtectionSystem As Integer
        Private _PB As Double
        Private _CostOfLPS As Double
        ''' <summary>
        ''' Starts at 0, so the first structure added becomes the primary one (see FollowIndex).
        ''' </summary>
        Private _PrimaryStructureIndex As Integer
        ''' <summary>
        ''' -1 means that no case of the project is chosen for comparison.
        ''' </summary>
        Private _UnprotectedCaseIndex As Integer = -1

        ''' <summary>
        ''' Each stored property passes its own name to SetValue. Keep that string equal to the
        ''' property name when renaming.
        ''' </summary>
        Public Property CaseName As String
            Get
                Return _CaseName
            End Get
            Set(value As String)
                SetValue(_CaseName, value, "CaseName")
            End Set
        End Property

        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(value As String)
                SetValue(_Title, value, "Title")
            End Set
        End Property

        Public Property CaseNote As String
            Get
                Return _CaseNote
            End Get
            Set(value As String)
                SetValue(_CaseNote, value, "CaseNote")
            End Set
        End Property

        ''' <summary>
        ''' Nothing in this class reads the four Consider flags. Each R property below asks the
        ''' calculator whatever their values are.
        ''' </summary>
        Public Property ConsiderR1 As Boolean
            Get
                Return _ConsiderR1
            End Get
            Set(value As Boolean)
                SetValue(_ConsiderR1, value, "ConsiderR1")
            End Set
        End Property

        Public Property ConsiderR2 As Boolean
            Get
                Return _ConsiderR2
            End Get
            Set(value As Boolean)
                SetValue(_ConsiderR2, value, "ConsiderR2")
            End Set
        End Property

        Public Property ConsiderR3 As Boolean
            Get
                Return _ConsiderR3
            End Get
            Set(value As Boolean)
                SetValue(_ConsiderR3, value, "ConsiderR3")
            End Set
        End Property

        Public Property ConsiderR4 As Boolean
            Get
                Return _ConsiderR4
            End Get
            Set(value As Boolean)
                SetValue(_ConsiderR4, value, "ConsiderR4")
            End Set
        End Property

        Public Property FlashDensityInputMode As Integer
            Get
                Return _FlashDensityInputMode
            End Get
            Set(value As Integer)
                SetValue(_FlashDensityInputMode, value, "FlashDensityInputMode")
            End Set
        End Property

        ''' <summary>
        ''' CaseBuilder.Reset sets FlashDensity to 1, Rho to 500 and ConsiderR1 to True. A case
        ''' created directly with New keeps 0, 0 and False.
        ''' </summary>
        Public Property FlashDensity As Double
            Get
                Return _FlashDensity
            End Get
            Set(value As Double)
                SetValue(_FlashDensity, value, "FlashDensity")
            End Set
        End Property

        Public Property Rho As Double
            Get
                Return _Rho
            End Get
            Set(value As Double)
                SetValue(_Rho, value, "Rho")
            End Set
        End Property

        Public Property ServiceLineDensity As Integer
            Get
                Return _ServiceLineDensity
            End Get
            Set(value As Integer)
                SetValue(_ServiceLineDensity, value, "ServiceLineDensity")
            End Set
        End Property

        Public Property CE As Double
            Get
                Return _CE
            End Get
            Set(value As Double)
                SetValue(_CE, value, "CE")
            End Set
        End Property

        Public Property StructureShieldValue As Integer
            Get
                Return _StructureShieldValue
            End Get
            Set(value As Integer)
                SetValue(_StructureShieldValue, value, "StructureShieldValue")
            End Set
        End Property

        Public Property KS1 As Double
            Get
                Return _KS1
            End Get
            Set(value As Double)
                SetValue(_KS1, value, "KS1")
            End Set
        End Property

        Public Property MeshWidth As Integer
            Get
                Return _MeshWidth
            End Get
            Set(value As Integer)
                SetValue(_MeshWidth, value, "MeshWidth")
            End Set
        End Property

        Public Property LightningProtectionSystem As Integer
            Get
                Return _LightningProtectionSystem
            End Get
            Set(value As Integer)
                SetValue(_LightningProtectionSystem, value, "LightningProtectionSystem")
            End Set
        End Property

        Public Property PB As Double
            Get
                Return _PB
            End Get
            Set(value As Double)
                SetValue(_PB, value, "PB")
            End Set
        End Property

        Public Property CostOfLPS As Double
            Get
                Return _CostOfLPS
            End Get
            Set(value As Double)
                SetValue(_CostOfLPS, value, "CostOfLPS")
            End Set
        End Property

        ''' <summary>
        ''' Children_CollectionChanged moves this index when structures are inserted or removed. A
        ''' value set by hand outside 0 to Structures.Count - 1 is accepted and makes
        ''' PrimaryStructure return Nothing.
        ''' </summary>
        Public Property PrimaryStructureIndex As Integer
            Get
                Return _PrimaryStructureIndex
            End Get
            Set(value As Integer)
                SetValue(_PrimaryStructureIndex, value, "PrimaryStructureIndex")
            End Set
        End Property

        ''' <summary>
        ''' This is a position in the project's Cases, not in this case. The setter does not check
        ''' the range; UnprotectedCase does.
        ''' </summary>
        Public Property UnprotectedCaseIndex As Integer
            Get
                Return _UnprotectedCaseIndex
            End Get
            Set(value As Integer)
                SetValue(_UnprotectedCaseIndex, value, "UnprotectedCaseIndex")
            End Set
        End Property

        ''' <summary>
        ''' The collection cannot be replaced, only changed in place (Add, Insert, Remove, Clear).
        ''' Each such change runs Children_CollectionChanged, which links the items and follows the
        ''' indices.
        ''' </summary>
        Public ReadOnly Property Structures As ObservableCollection(Of SRStructure)
            Get
                Return _Structures
            End Get
        End Property

        Public ReadOnly Property Lines As ObservableCollection(Of SRLine)
            Get
                Return _Lines
            End Get
        End Property

        Public ReadOnly Property Zones As ObservableCollection(Of SRZone)
            Get
                Return _Zones
            End Get
        End Property

        ''' <summary>
        ''' Nothing is accepted, and ChildChanged then does nothing. Any other value has its
        ''' back-reference set to this case, so it follows the last case it was given to.
        ''' </summary>
        Public Property Financial As SRFinancial
            Get
                Return _Financial
            End Get
            Set(value As SRFinancial)
                _Financial = value
                If value IsNot Nothing Then value.SRCase = Me
            End Set
        End Property

        ''' <summary>
        ''' Left out of the XML form, so a saved or cloned case comes back with no project. Until
        ''' the project is set again, Index gives -1, UnprotectedCase gives Nothing and Standard
        ''' falls back to _Standard.
        ''' </summary>
        <XmlIgnore>
        Public Property SRProject As SRProject
            Get
                Return _SRProject
            End Get
            Set(value As SRProject)
                ' Assigning the same project again returns early and raises nothing. A real change
                ' raises Standard, because Standard reads through the project.
                If _SRProject Is value Then Return
                _SRProject = value
                RaisePropertyChanged("Standard")
            End Set
        End Property

        ''' <summary>
        ''' Position in the project's cases, -1 outside a project.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                ' IndexOf also gives -1 when the project is set but its Cases does not hold this
                ' case. The position is searched on every read, so it follows insertions and
                ' removals of cases before this one.
                If _SRProject Is Nothing Then Return -1
                Return _SRProject.Cases.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property Standard As Integer
            Get
                ' Inside a project, the project's value wins. Moving a case into a project with
                ' another standard therefore changes which calculator produces all of its figures.
                If _SRProject Is Nothing Then Return _Standard
                Return _SRProject.Standard
            End Get
        End Property

        Public ReadOnly Property PrimaryStructure As SRStructure
            Get
                ' Nothing for a case with no structures yet (index 0, count 0). Also Nothing once
                ' FollowIndex has set the index to -1 after the primary structure was removed.
                If _PrimaryStructureIndex < 0 OrElse _PrimaryStructureIndex >= _Structures.Count Then Return Nothing
                Return _Structures(_PrimaryStructureIndex)
            End Get
        End Property

        ''' <summary>
        ''' The case of the same project this one is compared with (financial tab), Nothing for -1.
        ''' </summary>
        Public ReadOnly Property UnprotectedCase As SRCase
            Get
                ' Nothing outside a project and for any index out of range, e.g. index 2 in a
                ' project of two cases.
                If _SRProject Is Nothing OrElse _UnprotectedCaseIndex < 0 OrElse _UnprotectedCaseIndex >= _SRProject.Cases.Count Then Return Nothing
                Return _SRProject.Cases(_UnprotectedCaseIndex)
            End Get
        End Property

#Region "Calculated"

        ''' <summary>
        ''' The calculator of the case's standard, also for its zones, lines and protections.
        ''' </summary>
        Friend ReadOnly Property Calculator As IRiskCalculator
            Get
                ' The service looks up the calculator by Standard on every access. Nothing is
                ' cached, so each figure below is a fresh calculation over the whole case.
                Return SRProject.RiskCalculatorService.GetCalculator(Standard)
            End Get
        End Property

        ''' <summary>
        ''' Each figure hands the whole case (Me) to the calculator, which can reach its zones,
        ''' lines, structures and environment values through it. The figures depend on the current
        ''' inputs at the moment they are read.
        ''' </summary>
        Public ReadOnly Property R1 As Double
            Get
                Return Calculator.R1(Me)
            End Get
        End Property

        Public ReadOnly Property R1Direct As Double
            Get
                Return Calculator.R1Direct(Me)
            End Get
        End Property

        Public ReadOnly Property R1Indirect As Double
            Get
                Return Calculator.R1Indirect(Me)
            End Get
        End Property

        Public ReadOnly Property R1RA As Double
            Get
                Return Calculator.R1RA(Me)
            End Get
        End Property

        Public ReadOnly Property R1RB As Double
            Get
                Return Calculator.R1RB(Me)
            End Get
        End Property

        Public ReadOnly Property R1RC As Double
            Get
                Return Calculator.R1RC(Me)
            End Get
        End Property

        Public ReadOnly Property R1RM As Double
            Get
                Return Calculator.R1RM(Me)
            End Get
        End Property

        Public ReadOnly Property R2 As Double
            Get
                Return Calculator.R2(Me)
            End Get
        End Property

        Public ReadOnly Property R2Direct As Double
            Get
                Return Calculator.R2Direct(Me)
            End Get
        End Property

        Public ReadOnly Property R2Indirect As Double
            Get
                Return Calculator.R2Indirect(Me)
            End Get
        End Property

        Public ReadOnly Property R2RB As Double
            Get
                Return Calculator.R2RB(Me)
            End Get
        End Property

        Public ReadOnly Property R2RC As Double
            Get
                Return Calculator.R2RC(Me)
            End Get
        End Property

        Public ReadOnly Property R2RM As Double
            Get
                Return Calculator.R2RM(Me)
            End Get
        End Property

        Public ReadOnly Property R3 As Double
            Get
                Return Calculator.R3(Me)
            End Get
        End Property

        Public ReadOnly Property R3Direct As Double
            Get
                Return Calculator.R3Direct(Me)
            End Get
        End Property

        Public ReadOnly Property R3Indirect As Double
            Get
                Return Calculator.R3Indirect(Me)
            End Get
        End Property

        Public ReadOnly Property R3RB As Double
            Get
                Return Calculator.R3RB(Me)
            End Get
        End Property

        Public ReadOnly Property R4 As Double
            Get
                Return Calculator.R4(Me)
            End Get
        End Property

        Public ReadOnly Property R4Direct As Double
            Get
                Return Calculator.R4Direct(Me)
            End Get
        End Property

        Public ReadOnly Property R4Indirect As Double
            Get
                Return Calculator.R4Indirect(Me)
            End Get
        End Property

        Public ReadOnly Property R4RA As Double
            Get
                Return Calculator.R4RA(Me)
            End Get
        End Property

        Public ReadOnly Property R4RB As Double
            Get
                Return Calculator.R4RB(Me)
            End Get
        End Property

        Public ReadOnly Property R4RC As Double
            Get
                Return Calculator.R4RC(Me)
            End Get
        End Property

        Public ReadOnly Property R4RM As Double
            Get
                Return Calculator.R4RM(Me)
            End Get
        End Property

        ''' <summary>
        ''' Ng and Nt are calculator figures too, so like the R values they depend on Standard and
        ''' on the case's current inputs.
        ''' </summary>
        Public ReadOnly Property Ng As Double
            Get
                Return Calculator.Ng(Me)
            End Get
        End Property

        Public ReadOnly Property Nt As Integer
            Get
                Return Calculator.Nt(Me)
            End Get
        End Property

        ''' <summary>
        ''' Tolerable risks of the first edition: 1E-5 for loss of human life, 1E-3 otherwise.
        ''' </summary>
        Public ReadOnly Property R1Tolerable As Double
            Get
                ' These are constants: they depend neither on Standard nor on any value of the
                ' case.
                Return 0.00001
            End Get
        End Property

        Public ReadOnly Property R2Tolerable As Double
            Get
                Return 0.001
            End Get
        End Property

        Public ReadOnly Property R3Tolerable As Double
            Get
                Return 0.001
            End Get
        End Property

        Public ReadOnly Property R4Tolerable As Double
            Get
                Return 0.001
            End Get
        End Property

        ''' <summary>
        ''' Users served by the structure: the sum over its zones.
        ''' </summary>
        Public ReadOnly Property nz2 As Double
            Get
                ' CDbl turns each zone's user count into a Double before summing. With no zones
                ' the sum is 0.
                Return Aggregate z In _Zones Into Sum(CDbl(z.NumberOfUsersServedByZone))
            End Get
        End Property

        Public ReadOnly Property HeritageCost As Double
            Get
                ' The sum is 0 when the case has no zones.
                Return Aggregate z In _Zones Into Sum(z.HeritageCost)
            End Get
        End Property

        ''' <summary>
        ''' Total value of the structure: animals, building, content and systems of every zone.
        ''' </summary>
        Public ReadOnly Property costCt As Double
            Get
                ' The four costs are added per zone first, then summed over all zones. Two zones
                ' with costs 1, 2, 3 and 4 each give 20; no zones give 0.
                Return Aggregate z In _Zones Into Sum(z.costCa + z.costCb + z.costCc + z.costCs)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' An independent deep copy (through the XML form the project is saved in), outside any
        ''' project.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' Serialising and reading back builds new objects for every child, so edits to the
            ' copy never reach this case. SRProject is XmlIgnore, so the copy belongs to no
            ' project.
            Dim serializer As New XmlSerializer(GetType(SRCase))
            Using stream As New IO.MemoryStream()
                serializer.Serialize(stream, Me)
                stream.Position = 0
                Dim copy = CType(serializer.Deserialize(stream), SRCase)
                ' Standard is read-only and _Standard is Friend, so XmlSerializer writes neither.
                ' Without this line the copy would use _Standard = 0 instead of this case's
                ' effective standard, which may be the project's.
                copy._Standard = Standard
                Return copy
            End Using
        End Function

        ''' <summary>
        ''' Called by the children when one of their values changes: the financial figures follow.
        ''' </summary>
        Friend Sub ChildChanged()
            ' Only the financial figures are told to refresh, and only when Financial is set. This
            ' runs after each change to the case's own values (OnValueChanged) and after each
            ' change to a child collection.
            If _Financial IsNot Nothing Then _Financial.RaiseCalculatedChanged()
        End Sub

        ''' <summary>
        ''' Indices are followed only when the structures collection changes, because
        ''' PrimaryStructureIndex and every line's ConnectedRemoteStructureIndex point into it.
        ''' Changes to lines or zones leave both indices alone.
        ''' </summary>
        Private Sub Children_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If sender Is _Structures Then
                ' The indices are moved before the children are linked and ChildChanged runs, so
                ' the financial refresh sees them already on their items.
                PrimaryStructureIndex = FollowIndex(_PrimaryStructureIndex, e, _Structures.Count)
                For Each l In _Lines
                    l.ConnectedRemoteStructureIndex = FollowIndex(l.ConnectedRemoteStructureIndex, e, _Structures.Count)
                Next
            End If
            ' Every child in all three collections is linked again, not only e.NewItems. This also
            ' covers a Reset notification, where NewItems is Nothing.
            For Each s In _Structures
                s.SRCase = Me
            Next
            For Each l In _Lines
                l.SRCase = Me
            Next
            For Each z In _Zones
                z.SRCase = Me
            Next
            ChildChanged()
        End Sub

        ''' <summary>
        ''' Where the item that stood at index stands after the change e to its collection (count
        ''' items now), so that the primary structure, the lines' remote ends and the unprotected
        ''' case stay on their items when one before them is inserted or removed; -1 once it is
        ''' itself removed.
        ''' </summary>
        Friend Shared Function FollowIndex(index As Integer, e As NotifyCollectionChangedEventArgs, count As Integer) As Integer
            ' A negative index (-1, no item) passes through unchanged.
            If index < 0 Then Return index
            ' This handles a removal, or the old side of a Replace or Move. An index inside the
            ' removed range loses its item and becomes -1. An index after that range shifts down
            ' by the number of items removed: index 4 after removing 2 items at 1 becomes 2.
            ' Replacing the item at the index itself also gives -1.
            If e.OldItems IsNot Nothing AndAlso e.OldStartingIndex >= 0 AndAlso index >= e.OldStartingIndex Then
                If index < e.OldStartingIndex + e.OldItems.Count Then Return -1
                index -= e.OldItems.Count
            End If
            ' count - NewItems.Count is the size before the insert, so only an index that pointed
            ' at an existing item moves up. Inserting 1 item at 0 into 2 items (count 3) moves
            ' index 0 to 1. Appending never moves an index. Index 0 on an empty collection stays
            ' 0, which makes the first structure added the primary one.
            If e.NewItems IsNot Nothing AndAlso e.NewStartingIndex >= 0 AndAlso index >= e.NewStartingIndex AndAlso
               index < count - e.NewItems.Count Then index += e.NewItems.Count
            Return index
        End Function

        ''' <summary>
        ''' Every change to the case's own values refreshes the financial figures; propertyName is
        ''' not inspected, so every property counts.
        ''' </summary>
        Protected Overrides Sub OnValueChanged(propertyName As String)
            ChildChanged()
        End Sub

    End Class
End Namespace
