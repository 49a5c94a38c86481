Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' A service line entering the structure, made of one or more sections. Its risk components
    ''' come from the calculator of the project's standard; PLD, PLI, Cld and Cli follow from the
    ''' line's screen, type, withstand voltage and shielding/grounding/isolation choices.
    ''' </summary>
    Public Class SRLine
        Inherits ModelBase

        ''' <summary>
        ''' Sections are owned through this read-only collection. The constructor hooks its
        ''' CollectionChanged event, so every add, remove, replace or reset re-points each current
        ''' section's SRLine at this line and notifies the case.
        ''' </summary>
        Private ReadOnly _LineSections As New ObservableCollection(Of SRLineSection)

        Public Sub New()
            ' The field initializer has already created the collection when this runs, so the
            ' handler is attached before any section can be added, including sections added while
            ' the line is filled from XML.
            AddHandler _LineSections.CollectionChanged, AddressOf LineSections_CollectionChanged
        End Sub

        Private _Identification As String = ""
        ''' <summary>
        ''' -1 marks a line with no remote structure. ConnectedRemoteStructure returns Nothing for
        ''' it and for any index outside the case's Structures, and Ha then becomes 0.
        ''' </summary>
        Private _ConnectedRemoteStructureIndex As Integer = -1
        Private _LocationRelativeToSurroundings As Integer
        Private _Cdc As Double
        Private _IncomingLineType As Integer
        ''' <summary>
        ''' Selects the PLD row: 1, 2 and 3 pick a row of the table, and any other value, 0
        ''' included, makes PLD 1 whatever UW is.
        ''' </summary>
        Private _IncomingLineShielding As Integer
        ''' <summary>
        ''' Code 0 to 9 as listed on Cld. Cld and Cli both read it, and values outside 0 to 9 fall
        ''' to their Else branches.
        ''' </summary>
        Private _ShieldingGroundingAndIsolation As Integer
        Private _InternalWiringType As Integer
        Private _KS3 As Double
        Private _ConnectedEquipmentWithstand As Integer
        ''' <summary>
        ''' Withstand voltage in kV as WithstandColumn compares it: bounds 1, 1.5, 2.5 and 4, each
        ''' inclusive.
        ''' </summary>
        Private _UW As Double
        Private _ServiceEntranceSpd As Integer
        Private _PSPDe As Double
        Private _CoordinatedSpdSet As Integer
        Private _PSPDc As Double
        Private _CostOfServiceProtection As Double
        Private _CostOfCoordinatedProtection As Double

        Public Property Identification As String
            Get
                Return _Identification
            End Get
            Set(value As String)
                SetValue(_Identification, value, "Identification")
            End Set
        End Property

        Public Property ConnectedRemoteStructureIndex As Integer
            Get
                Return _ConnectedRemoteStructureIndex
            End Get
            Set(value As Integer)
                SetValue(_ConnectedRemoteStructureIndex, value, "ConnectedRemoteStructureIndex")
            End Set
        End Property

        Public Property LocationRelativeToSurroundings As Integer
            Get
                Return _LocationRelativeToSurroundings
            End Get
            Set(value As Integer)
                SetValue(_LocationRelativeToSurroundings, value, "LocationRelativeToSurroundings")
            End Set
        End Property

        Public Property Cdc As Double
            Get
                Return _Cdc
            End Get
            Set(value As Double)
                SetValue(_Cdc, value, "Cdc")
            End Set
        End Property

        Public Property IncomingLineType As Integer
            Get
                Return _IncomingLineType
            End Get
            Set(value As Integer)
                SetValue(_IncomingLineType, value, "IncomingLineType")
            End Set
        End Property

        Public Property IncomingLineShielding As Integer
            Get
                Return _IncomingLineShielding
            End Get
            Set(value As Integer)
                SetValue(_IncomingLineShielding, value, "IncomingLineShielding")
            End Set
        End Property

        Public Property ShieldingGroundingAndIsolation As Integer
            Get
                Return _ShieldingGroundingAndIsolation
            End Get
            Set(value As Integer)
                SetValue(_ShieldingGroundingAndIsolation, value, "ShieldingGroundingAndIsolation")
            End Set
        End Property

        Public Property InternalWiringType As Integer
            Get
                Return _InternalWiringType
            End Get
            Set(value As Integer)
                SetValue(_InternalWiringType, value, "InternalWiringType")
            End Set
        End Property

        Public Property KS3 As Double
            Get
                Return _KS3
            End Get
            Set(value As Double)
                SetValue(_KS3, value, "KS3")
            End Set
        End Property

        Public Property ConnectedEquipmentWithstand As Integer
            Get
                Return _ConnectedEquipmentWithstand
            End Get
            Set(value As Integer)
                SetValue(_ConnectedEquipmentWithstand, value, "ConnectedEquipmentWithstand")
            End Set
        End Property

        Public Property UW As Double
            Get
                Return _UW
            End Get
            Set(value As Double)
                SetValue(_UW, value, "UW")
            End Set
        End Property

        Public Property ServiceEntranceSpd As Integer
            Get
                Return _ServiceEntranceSpd
            End Get
            Set(value As Integer)
                SetValue(_ServiceEntranceSpd, value, "ServiceEntranceSpd")
            End Set
        End Property

        Public Property PSPDe As Double
            Get
                Return _PSPDe
            End Get
            Set(value As Double)
                SetValue(_PSPDe, value, "PSPDe")
            End Set
        End Property

        Public Property CoordinatedSpdSet As Integer
            Get
                Return _CoordinatedSpdSet
            End Get
            Set(value As Integer)
                SetValue(_CoordinatedSpdSet, value, "CoordinatedSpdSet")
            End Set
        End Property

        Public Property PSPDc As Double
            Get
                Return _PSPDc
            End Get
            Set(value As Double)
                SetValue(_PSPDc, value, "PSPDc")
            End Set
        End Property

        Public Property CostOfServiceProtection As Double
            Get
                Return _CostOfServiceProtection
            End Get
            Set(value As Double)
                SetValue(_CostOfServiceProtection, value, "CostOfServiceProtection")
            End Set
        End Property

        Public Property CostOfCoordinatedProtection As Double
            Get
                Return _CostOfCoordinatedProtection
            End Get
            Set(value As Double)
                SetValue(_CostOfCoordinatedProtection, value, "CostOfCoordinatedProtection")
            End Set
        End Property

        Public ReadOnly Property LineSections As ObservableCollection(Of SRLineSection)
            Get
                Return _LineSections
            End Get
        End Property

        ''' <summary>
        ''' Not written to XML, so after loading it stays Nothing until it is assigned again. While
        ''' it is Nothing, LineNo, Ha and Hb return 0, and the R-properties below cannot be read
        ''' because they go through it unchecked.
        ''' </summary>
        <XmlIgnore>
        Public Property SRCase As SRCase

        Public ReadOnly Property LineNo As Integer
            Get
                ' With no case the line has no position, so 0 stands for "not numbered".
                If _SRCase Is Nothing Then Return 0
                ' The number is 1-based, so the third line of the case gives 3. A line that the
                ' case does not contain gets IndexOf -1, which also yields 0.
                Return _SRCase.Lines.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>
        ''' The structure at the far end (ConnectedRemoteStructureIndex in the case), Nothing for -1.
        ''' </summary>
        Public ReadOnly Property ConnectedRemoteStructure As SRStructure
            Get
                ' The index is checked against the current Structures count on every read. A
                ' structure removed after the index was set makes this Nothing rather than
                ' throwing.
                If _SRCase Is Nothing OrElse _ConnectedRemoteStructureIndex < 0 OrElse _ConnectedRemoteStructureIndex >= _SRCase.Structures.Count Then Return Nothing
                Return _SRCase.Structures(_ConnectedRemoteStructureIndex)
            End Get
        End Property

        ''' <summary>
        ''' Height of the structure at the far end (a) of the line, 0 when there is none.
        ''' </summary>
        Public ReadOnly Property Ha As Double
            Get
                ' HeightOf returns 0 when there is no remote structure, so an unconnected line has
                ' Ha 0.
                Return HeightOf(ConnectedRemoteStructure)
            End Get
        End Property

        ''' <summary>
        ''' Height of the structure the line enters (b): the case's primary structure.
        ''' </summary>
        Public ReadOnly Property Hb As Double
            Get
                If _SRCase Is Nothing Then Return 0
                ' The height is read from the primary structure's shape and dimensions on every
                ' call. It is not stored, and no change notification is raised for it here.
                Return HeightOf(_SRCase.PrimaryStructure)
            End Get
        End Property

        ''' <summary>
        ''' Probability of failure of internal systems by a flash to the line (PLD), by the screen
        ''' resistance of the line (IncomingLineShielding row) and the withstand voltage UW.
        ''' </summary>
        Public ReadOnly Property PLD As Double
            Get
                ' The row comes from the shielding and the column from UW. For example, shielding
                ' 2 with UW 2.5 gives column 2 and PLD 0.6, and shielding 3 with UW 7 gives column
                ' 4 and PLD 0.02.
                Select Case _IncomingLineShielding
                    Case 1
                        Return {1, 1, 0.95, 0.9, 0.8}(WithstandColumn)
                    Case 2
                        Return {0.9, 0.8, 0.6, 0.3, 0.1}(WithstandColumn)
                    Case 3
                        Return {0.6, 0.4, 0.2, 0.04, 0.02}(WithstandColumn)
                    Case Else
                        Return 1
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Probability of failure of internal systems by a flash near the line (PLI), by the
        ''' withstand voltage UW alone (first edition, Table B.7: 1.5 kV 1, 2.5 kV 0.6, 4 kV 0.3, 6 kV 0.16).
        ''' </summary>
        Public ReadOnly Property PLI As Double
            Get
                ' Only UW matters here, and UW up to 1.5 gives 1. For example, UW 3 falls in
                ' column 3 and gives 0.3.
                Return {1, 1, 0.6, 0.3, 0.16}(WithstandColumn)
            End Get
        End Property

        ''' <summary>
        ''' Factors for the shielding, grounding and isolation of the line (0 unshielded aerial,
        ''' 1 unshielded buried, 2 multi-grounded neutral power line, 3 shielded buried and 4 shielded
        ''' aerial with the shield not bonded to the equipment's bar, 5 shielded buried and 6 shielded
        ''' aerial bonded, 7 lightning protective cable or duct, 8 no external line, 9 isolating
        ''' interfaces).
        ''' </summary>
        Public ReadOnly Property Cld As Double
            Get
                ' Codes 7, 8 and 9 give 0. All other codes, including values below 0 or above 9,
                ' give 1.
                Return If(_ShieldingGroundingAndIsolation >= 7, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Cli As Double
            Get
                ' Codes 0 and 1 and any unlisted value give 1, while 5 to 9 give 0. Only the
                ' multi-grounded neutral (2), the unbonded shielded buried line (3) and the
                ' unbonded shielded aerial line (4) have partial factors.
                Select Case _ShieldingGroundingAndIsolation
                    Case 2
                        Return 0.2
                    Case 3
                        Return 0.3
                    Case 4
                        Return 0.1
                    Case 5, 6, 7, 8, 9
                        Return 0
                    Case Else
                        Return 1
                End Select
            End Get
        End Property

#Region "Calculated"

        ''' <summary>
        ''' Every value in this region is computed by the case's calculator, which is given this
        ''' line. The line must therefore belong to a case whose Calculator is available. None of
        ''' these names is raised by OnValueChanged, so this class sends no change notices for them.
        ''' </summary>
        Public ReadOnly Property R1RU As Double
            Get
                Return _SRCase.Calculator.R1RU(Me)
            End Get
        End Property

        Public ReadOnly Property R1RV As Double
            Get
                Return _SRCase.Calculator.R1RV(Me)
            End Get
        End Property

        Public ReadOnly Property R1RW As Double
            Get
                Return _SRCase.Calculator.R1RW(Me)
            End Get
        End Property

        Public ReadOnly Property R1RZ As Double
            Get
                Return _SRCase.Calculator.R1RZ(Me)
            End Get
        End Property

        Public ReadOnly Property R2RV As Double
            Get
                Return _SRCase.Calculator.R2RV(Me)
            End Get
        End Property

        Public ReadOnly Property R2RW As Double
            Get
                Return _SRCase.Calculator.R2RW(Me)
            End Get
        End Property

        Public ReadOnly Property R2RZ As Double
            Get
                Return _SRCase.Calculator.R2RZ(Me)
            End Get
        End Property

        Public ReadOnly Property R3RV As Double
            Get
                Return _SRCase.Calculator.R3RV(Me)
            End Get
        End Property

        Public ReadOnly Property R4RU As Double
            Get
                Return _SRCase.Calculator.R4RU(Me)
            End Get
        End Property

        Public ReadOnly Property R4RV As Double
            Get
                Return _SRCase.Calculator.R4RV(Me)
            End Get
        End Property

        Public ReadOnly Property R4RW As Double
            Get
                Return _SRCase.Calculator.R4RW(Me)
            End Get
        End Property

        Public ReadOnly Property R4RZ As Double
            Get
                Return _SRCase.Calculator.R4RZ(Me)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Column of the PLD and PLI tables for UW: 1, 1.5, 2.5, 4 and 6 kV (the first edition's
        ''' Tables B.6 and B.7 start at 1.5 kV; the 1 kV PLD values are those of the 2010 edition).
        ''' </summary>
        Private ReadOnly Property WithstandColumn As Integer
            Get
                ' The bounds are inclusive and checked in rising order. UW 1.5 gives column 1, 1.6
                ' gives column 2, and 0 or a negative UW gives column 0.
                If _UW <= 1 Then Return 0
                If _UW <= 1.5 Then Return 1
                If _UW <= 2.5 Then Return 2
                If _UW <= 4 Then Return 3
                ' Any UW above 4 uses the last column, so 6 kV and 10 kV read the same PLD and
                ' PLI.
                Return 4
            End Get
        End Property

        ''' <summary>
        ''' The height among a structure's dimensions (as the calculator's Ad reads them by shape).
        ''' </summary>
        Private Shared Function HeightOf(s As SRStructure) As Double
            ' A missing structure counts as height 0, which lets Ha pass Nothing straight through.
            If s Is Nothing Then Return 0
            Select Case s.Shape
                Case StructureShape.rctangular
                    Return s.Dimension3
                Case StructureShape.LShape, StructureShape.TShape
                    ' For L and T shapes the taller of the two height dimensions is used. For
                    ' example, 8 and 12 give 12.
                    Return Math.Max(s.Dimension3, s.Dimension4)
                Case StructureShape.circular, StructureShape.userDefined
                    Return s.Dimension2
                Case Else
                    ' Shapes not listed here give height 0.
                    Return 0
            End Select
        End Function

        Private Sub LineSections_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' Every current section is re-pointed, not just e.NewItems, so a Reset or Replace also
            ' leaves each section pointing at this line.
            For Each ls In _LineSections
                ls.SRLine = Me
            Next
            ' Any change to the section list is reported to the owning case. Nothing is reported
            ' while the line is not yet part of a case.
            If _SRCase IsNot Nothing Then _SRCase.ChildChanged()
        End Sub

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' Notices go out for these derived values whichever property changed, since they read
            ' several fields. Ha, Hb and LineNo are not in the list.
            For Each calculated In {"ConnectedRemoteStructure", "PLD", "PLI", "Cld", "Cli"}
                RaisePropertyChanged(calculated)
            Next
            ' The case is told last, after the line's own derived values have been announced.
            If _SRCase IsNot Nothing Then _SRCase.ChildChanged()
        End Sub

    End Class
End Namespace
