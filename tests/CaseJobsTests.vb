Imports Unity
Imports Unity.Resolution
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' The tabs of a case (general, environment, structures, lines, zones, protection, financial)
    ''' driven as a user drives them in a new project, and the figures each edit must change.
    ''' </summary>
    Public Class CaseJobsTests
        Inherits TestProgram

        ''' <summary>
        ''' Built anew for every test, since xUnit creates a new instance of the class for each
        ''' Fact, so edits made in one test never reach another.
        ''' </summary>
        Private ReadOnly _Project As ProjectViewModel
        ''' <summary>
        ''' The project's first case. SRCase, Line and Zone below all read through it.
        ''' </summary>
        Private ReadOnly _Case As ICaseViewModel

        ''' <summary>
        ''' Runs before every test. The tests take their starting figures after these edits and
        ''' compare later figures against them, so they depend on this starting state.
        ''' </summary>
        Public Sub New()
            _Project = NewProject()
            _Case = _Project.CaseViewModels(0)
            ' A 40 x 20 x 10 m primary structure, so the flashes to it count.
            With _Case.StructuresViewModel.StructureViewModels(0)
                .Dimension1 = 40
                .Dimension2 = 20
                .Dimension3 = 10
            End With
            ' An ordinary risk of fire, so that flashes to the structure and to the line harm its zone.
            Zone.RiskOfFireOrPhysicalDamageSelectedItem = Zone.RiskOfFireOrPhysicalDamageTable.GetRowFromIndex(2)
        End Sub

        ''' <summary>
        ''' Read again on each use rather than kept, so the assertions see the model that the view
        ''' models write to.
        ''' </summary>
        Private ReadOnly Property SRCase As SRCase
            Get
                Return _Case.SRCase
            End Get
        End Property

        ''' <summary>
        ''' The case's first line. Tests that insert a line reach the new one at index 1.
        ''' </summary>
        Private ReadOnly Property Line As ILineViewModel
            Get
                Return _Case.LinesViewModel.LineViewModels(0)
            End Get
        End Property

        ''' <summary>
        ''' The case's first zone, which the constructor gave a fire risk.
        ''' </summary>
        Private ReadOnly Property Zone As IZoneViewModel
            Get
                Return _Case.ZonesViewModel.ZoneViewModels(0)
            End Get
        End Property

        ''' <summary>
        ''' The new zone is taken at index 1, which holds only while the case has one zone, so each
        ''' test calls this at most once. Row 1 of the location table is the outside choice: the PTU
        ''' test sees PTU switched off when a zone takes that row.
        ''' </summary>
        Private Function AddOutsideZone() As IZoneViewModel
            _Case.ZonesViewModel.InsertZoneCommand.Execute(Nothing)
            Dim outside = _Case.ZonesViewModel.ZoneViewModels(1)
            outside.ZoneLocationSelectedItem = outside.ZoneLocationTable.GetRowFromIndex(1)
            Return outside
        End Function

        Private Shared Sub Near(expected As Double, actual As Double)
            ' Both values are rounded to 9 decimal places, so products of doubles that differ only
            ' in their last bits still compare equal.
            Assert.Equal(expected, actual, 9)
        End Sub

        <Fact>
        Public Sub GeneralTabWritesTheCaseAndTheRisksToConsider()
            Dim general = _Case.GeneralViewModel
            general.CaseName = "Office"
            general.Title = "Block A"
            general.ConsiderR1 = False
            general.ConsiderR4 = True
            Assert.Equal({"Office", "Block A"}, {SRCase.CaseName, SRCase.Title})
            ' R2 and R3 are never set here, so their False comes from the new case's defaults.
            Assert.Equal({False, False, False, True}, {SRCase.ConsiderR1, SRCase.ConsiderR2, SRCase.ConsiderR3, SRCase.ConsiderR4})
        End Sub

        <Fact>
        Public Sub EnvironmentTabSetsNgRhoAndCe()
            Dim environment = _Case.EnvironmentViewModel
            ' Taken before the density changes. The next check expects R1 to grow by exactly 3.8,
            ' which holds only if R1 is proportional to Ng and this value is the one for Ng 1.
            Dim r1 = SRCase.R1
            ' Flashes per 10 km² per year: 37.3 is kept as 38 and gives Ng 3.8.
            environment.FlashDensityInputModeSelectedItem = environment.FlashDensityInputModeTable.GetRowFromIndex(1)
            environment.FlashDensity = 37.3
            Assert.Equal(38.0, SRCase.FlashDensity)
            Near(3.8, SRCase.Ng)
            Near(r1 * 3.8, SRCase.R1)
            ' Ce weighs the flashes near the line (RZ, with a loss by overvoltage).
            Zone.L1DueToOvervoltageSelectedItem = Zone.L1DueToOvervoltageTable.GetRowFromIndex(1)
            ' With an overvoltage loss chosen but no service line density yet, RZ is still 0.
            ' Choosing row 3 of the density table makes it positive.
            Assert.Equal(0.0, SRCase.Lines(0).R1RZ)
            environment.ServiceLineDensitySelectedItem = environment.ServiceLineDensityTable.GetRowFromIndex(3)
            Assert.True(SRCase.Lines(0).R1RZ > 0)
            Dim section = Line.LineSectionViewModels(0)
            section.TypeOfServiceToTheStructureSelectedItem = section.TypeOfServiceToTheStructureTable.GetRowFromIndex(1)
            ' Taken after the section's service type changes. The check below expects raising Rho
            ' to 2000 to raise R1, so with this type R1 depends on the soil resistivity.
            Dim buried = SRCase.R1
            environment.Rho = 2000
            Assert.True(SRCase.R1 > buried)
        End Sub

        <Fact>
        Public Sub StructuresTabSetsTheLocationAndTheRemoteEndOfALine()
            Dim structures = _Case.StructuresViewModel
            Dim primary = structures.StructureViewModels(0)
            ' Cd goes to 1 and R1Direct grows fourfold, which fits a starting Cd of 0.25, the
            ' value DALTests reads back after opening a project.
            Dim direct = SRCase.R1Direct
            Assert.True(direct > 0)
            primary.LocationRelativeToSurroundingsSelectedItem = primary.LocationRelativeToSurroundingsTable.GetRowFromIndex(2)
            Assert.Equal(1.0, SRCase.PrimaryStructure.Cd)
            Near(direct * 4, SRCase.R1Direct)
            ' A structure at the far end of the line adds its flashes to the line's.
            Dim indirect = SRCase.R1Indirect
            structures.InsertStructureCommand.Execute(Nothing)
            Dim remote = structures.StructureViewModels(1)
            remote.Dimension1 = 10
            remote.Dimension2 = 10
            remote.Dimension3 = 5
            Assert.Contains(SRCase.Structures(1), Line.RemoteStructures)
            Line.ConnectedRemoteStructure = SRCase.Structures(1)
            ' The index stored on the model is the structure's position in SRCase.Structures, here
            ' 1.
            Assert.Equal(1, SRCase.Lines(0).ConnectedRemoteStructureIndex)
            Assert.True(SRCase.R1Indirect > indirect)
            ' The primary structure can't be a line's far end; "None" clears the error.
            Dim errors = CType(Line, ComponentModel.INotifyDataErrorInfo)
            ' No error gives Nothing rather than an empty list, as the Null assertion requires.
            Assert.Null(errors.GetErrors("ConnectedRemoteStructure"))
            Line.ConnectedRemoteStructure = SRCase.PrimaryStructure
            Assert.NotEmpty(errors.GetErrors("ConnectedRemoteStructure"))
            ' The "None" entry is the one whose Index is -1.
            Line.ConnectedRemoteStructure = Line.RemoteStructures.Single(Function(s) s.Index = -1)
            Assert.Null(errors.GetErrors("ConnectedRemoteStructure"))
        End Sub

        <Fact>
        Public Sub AShapeChangeIsToldAndUndone()
            Dim primary = _Case.StructuresViewModel.StructureViewModels(0)
            Dim raised As New List(Of String)
            AddHandler CType(primary, ComponentModel.INotifyPropertyChanged).PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
            primary.ShapeValue = 1
            Assert.Contains("ShapeValue", raised)
            ' Undo reverts only the latest edit, the shape, so the earlier dimension edits stay
            ' and Shape returns to its default 0.
            Boot.GlobalCommands.UndoCommand.Execute(Nothing)
            Assert.Equal(0, SRCase.PrimaryStructure.Shape)
        End Sub

        <Fact>
        Public Sub MeshWidthIsTakenInCentimetresAsItsLabelSays()
            ' The resource label must end in "(cm)", so the 50 typed below is the same unit the
            ' user reads.
            Assert.EndsWith("(cm)", Boot.Container.Resolve(Of IResourceManagerService)().GetResourceString("CoreStrings", "MeshCalculatorView_MeshWidth"))
            Dim structures = _Case.StructuresViewModel
            structures.MeshWidth = 50
            ' The typed width reaches KS1 only when the apply command runs, so the check comes
            ' after it.
            structures.MeshWidthApplyCommand.Execute(Nothing)
            ' 50 cm: the KS1 of the table's 0.5 m mesh.
            Near(structures.StructureShieldTable.GetRowFromIndex(4).Value, SRCase.KS1)
            ' The same path for the zone shield: the outside zone's width must set its KS2 from
            ' row 4 of its own table.
            Dim zone = AddOutsideZone()
            zone.MeshWidth = 50
            zone.MeshWidthApplyCommand.Execute(Nothing)
            Near(zone.ShieldAtZoneBoundaryTable.GetRowFromIndex(4).Value, SRCase.Zones(1).KS2)
        End Sub

        <Fact>
        Public Sub RemovingAStructureKeepsThePrimaryAndTheLinesRemoteEndsOnTheirStructures()
            Dim structures = _Case.StructuresViewModel
            structures.InsertStructureCommand.Execute(Nothing)
            structures.InsertStructureCommand.Execute(Nothing)
            Dim primary = SRCase.Structures(1)
            Dim remote = SRCase.Structures(2)
            structures.PrimaryStructure = primary
            Line.ConnectedRemoteStructure = remote
            ' Selecting index 0 removes the original primary structure. The remaining structures
            ' move down one place, yet the reference checks expect the primary and the far end to
            ' stay on the same objects, both after removal and after undo.
            structures.SelectedIndex = 0
            structures.RemoveStructureCommand.Execute(Nothing)
            Assert.Same(primary, SRCase.PrimaryStructure)
            Assert.Same(remote, SRCase.Lines(0).ConnectedRemoteStructure)
            Boot.GlobalCommands.UndoCommand.Execute(Nothing)
            Assert.Same(primary, SRCase.PrimaryStructure)
            Assert.Same(remote, SRCase.Lines(0).ConnectedRemoteStructure)
        End Sub

        <Fact>
        Public Sub LinesTabAddsALineWhoseChoicesChangeItsRisks()
            Dim lines = _Case.LinesViewModel
            Dim r1 = SRCase.R1
            lines.InsertLineCommand.Execute(Nothing)
            Dim added = lines.LineViewModels(1)
            Assert.True(SRCase.R1 > r1)
            Dim rv = SRCase.Lines(1).R1RV
            ' A new line starts with the same choices as the first one, so its RV equals the first
            ' line's.
            Near(SRCase.Lines(0).R1RV, rv)
            added.IncomingLineShieldingSelectedItem = added.IncomingLineShieldingTable.GetRowFromIndex(3)
            added.ConnectedEquipmentWithstandSelectedItem = added.ConnectedEquipmentWithstandTable.GetRowFromIndex(4)
            Assert.Equal(0.02, SRCase.Lines(1).PLD)
            ' PLD falls to 0.02 and RV scales by exactly that factor, so the line's PLD was 1
            ' before these choices.
            Near(rv * 0.02, SRCase.Lines(1).R1RV)
            ' A line without a transformer (Ct 1 instead of 0.2) takes five times the flashes.
            Dim section = added.LineSectionViewModels(0)
            section.PresenceOfTransformerSelectedItem = section.PresenceOfTransformerTable.GetRowFromIndex(1)
            Near(rv * 0.02 * 5, SRCase.Lines(1).R1RV)
        End Sub

        <Fact>
        Public Sub ALineOfNoCaseFollowsItsSections()
            Dim factory = Boot.Container.Resolve(Of IModelFactory)()
            Dim line = factory.CreateLine()
            ' Unity matches the overrides by constructor parameter name, so "SRLine" and
            ' "StructuresViewModel" must stay the names of LineViewModel's constructor parameters.
            Dim lineViewModel = Boot.Container.Resolve(Of ILineViewModel)(New ParameterOverride("SRLine", line), New ParameterOverride("StructuresViewModel", _Case.StructuresViewModel))
            line.LineSections.Add(factory.CreateLineSection())
            ' The section is added to the model after the view model exists. The check expects a
            ' matching section view model, in the same order, without any call on the view model.
            Assert.Equal(line.LineSections, lineViewModel.LineSectionViewModels.Select(Function(s) s.SRLineSection))
        End Sub

        <Fact>
        Public Sub RemovingTheSelectedLineLeavesTheTabAndTheCaseFreeToBeLeft()
            Dim lines = _Case.LinesViewModel
            lines.IsSelected = True
            lines.InsertLineCommand.Execute(Nothing)
            lines.SelectedIndex = 1
            ' Removes the inserted line at index 1 while the tab is selected.
            lines.RemoveLineCommand.Execute(Nothing)
            ' As the list reports once its selected item is gone.
            lines.SelectedIndex = -1
            lines.IsSelected = False
            ' After the tab is left, a second case is inserted and selected. The global zone
            ' command must then act on that case, so the first case keeps its single zone.
            Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
            _Project.SelectedIndex = 1
            Boot.GlobalCommands.InsertZoneCommand.Execute(Nothing)
            Assert.Equal(1, SRCase.Zones.Count)
        End Sub

        <Fact>
        Public Sub TabsShowAgainTheFiguresAChoiceChanges()
            Dim raised As New List(Of String)
            Dim section = Line.LineSectionViewModels(0)
            Dim protection = _Case.ProtectionViewModel
            ' One handler records the property names raised by all five view models into one list.
            For Each viewModel In New Object() {Zone, Line, section, protection, _Case.FinancialViewModel}
                AddHandler CType(viewModel, ComponentModel.INotifyPropertyChanged).PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
            Next
            Zone.L1DueToSpecialHazardSelectedItem = Zone.L1DueToSpecialHazardTable.GetRowFromIndex(1)
            Line.IncomingLineShieldingSelectedItem = Line.IncomingLineShieldingTable.GetRowFromIndex(3)
            section.PresenceOfTransformerSelectedItem = section.PresenceOfTransformerTable.GetRowFromIndex(1)
            protection.LightningProtectionSystemSelectedItem = protection.LightningProtectionSystemTable.GetRowFromIndex(2)
            _Case.FinancialViewModel.InterestRate = 0.05
            Dim shown = {"hZ1", "PLD", "Ct", "PB", "AnnualCostOfProtection"}
            ' Intersect keeps the order of the first list and drops repeats, so this passes when
            ' each name was raised at least once, whatever the order or the count.
            Assert.Equal(shown, shown.Intersect(raised))
        End Sub

        <Fact>
        Public Sub ZonesTabAddsAnOutsideZoneWhoseLossCounts()
            Dim outside = AddOutsideZone()
            outside.TypeOfSoilOrFloorSelectedItem = outside.TypeOfSoilOrFloorTable.GetRowFromIndex(0)
            outside.L1DueToStepAndTouchVoltageSelectedItem = outside.L1DueToStepAndTouchVoltageTable.GetRowFromIndex(1)
            ' The area terms come from the constructor's 40 x 20 x 10 m structure: 800 = 40 x 20,
            ' 6 x 10 x 60 = 6 x height x (length + width), and 9π x 100 = 9π x height².
            Dim nd = 0.25 * (800 + 6 * 10 * 60 + 9 * Math.PI * 100) * 10 ^ -6
            Near(nd * 0.01 * 0.01, SRCase.R1RA)
            ' What the loss calculator's callback writes for loss 0.
            outside.Lt1 = 0.02
            ' Only the last factor moves, from 0.01 to 0.02, so that factor is the zone's Lt1, and
            ' RA is proportional to it.
            Near(nd * 0.01 * 0.02, SRCase.R1RA)
        End Sub

        <Fact>
        Public Sub ProtectionLpsSetsPbAndSpdsAndNoLpsAsksWhetherToRemoveTheSpds()
            Dim protection = _Case.ProtectionViewModel
            Dim lps = protection.LightningProtectionSystemTable
            Dim line = SRCase.Lines(0)
            ' With row 4, PB becomes 0.02 and the line gets SPD settings 4 and 0, with PSPDe 0.01.
            protection.LightningProtectionSystemSelectedItem = lps.GetRowFromIndex(4)
            Assert.Equal(0.02, SRCase.PB)
            Assert.Equal({4, 0}, {line.ServiceEntranceSpd, line.CoordinatedSpdSet})
            Assert.Equal(0.01, line.PSPDe)
            ' Choosing an LPS asks nothing.
            Assert.Empty(Captions)
            ' The answer is set before the change, because the question comes up inside the
            ' setter.
            MessageBoxAnswer = GenericMessageBoxResult.No
            protection.LightningProtectionSystemSelectedItem = lps.GetRowFromIndex(0)
            ' With the answer No, row 0 asks once, sets PB back to 1 and leaves the SPDs in place.
            Assert.Single(Captions)
            Assert.Equal(1.0, SRCase.PB)
            Assert.Equal(0.01, line.PSPDe)
            protection.LightningProtectionSystemSelectedItem = lps.GetRowFromIndex(4)
            MessageBoxAnswer = GenericMessageBoxResult.Yes
            ' With the answer Yes, the same change removes the SPDs, and PSPDe returns to 1.
            protection.LightningProtectionSystemSelectedItem = lps.GetRowFromIndex(0)
            Assert.Equal(0, line.ServiceEntranceSpd)
            Assert.Equal(1.0, line.PSPDe)
        End Sub

        <Fact>
        Public Sub ProtectionMeasuresOfAnOutsideZoneReduceItsRA()
            AddOutsideZone()
            Dim ra = SRCase.R1RA
            ' The protection measures at index 1 belong to the zone at index 1, the outside zone
            ' just added.
            Dim measures = _Case.ProtectionViewModel.ProtectionZoneViewModels(1)
            measures.WarningNotices = True
            Near(0.1, measures.PA)
            Near(ra * 0.1, SRCase.R1RA)
            ' Choosing None clears the warning notices on the model, so RA returns to the figure
            ' taken before them.
            measures.None = True
            Assert.False(SRCase.Zones(1).Protection.WarningNotices)
            Near(ra, SRCase.R1RA)
        End Sub

        <Fact>
        Public Sub PtuMeasuresAreOfferedForAnInsideZoneAndClearedWhenItGoesOutside()
            Dim measures = _Case.ProtectionViewModel.ProtectionZoneViewModels(0)
            Assert.True(measures.PTUEnabled)
            measures.WarningNoticesPTU = True
            Near(0.1, measures.PTU)
            ' Moving the zone outside turns PTU off, selects NonePTU and resets PTU to 1, undoing
            ' the 0.1 set above.
            Zone.ZoneLocationSelectedItem = Zone.ZoneLocationTable.GetRowFromIndex(1)
            Assert.False(measures.PTUEnabled)
            Assert.True(measures.NonePTU)
            Near(1, measures.PTU)
        End Sub

        <Fact>
        Public Sub FinancialTabWeighsTheAnnualCostOfProtectionAgainstTheUnprotectedCase()
            Dim financial = _Case.FinancialViewModel
            _Case.ProtectionViewModel.CostOfLPS = 10000
            financial.InterestRate = 0.04
            financial.AmortizationRate = 0.05
            financial.MaintenanceRate = 0.01
            ' 10000 x (0.04 + 0.05 + 0.01) = 1000.
            Near(1000, financial.AnnualCostOfProtection)
            financial.CostOfLoss = 1500
            ' The saving is the cost of loss less the annual cost and the residual loss: 1500 -
            ' 1000 - residual = 500 - residual.
            Near(500 - SRCase.Financial.CostOfResidualLoss, financial.AnnualSaving)
            ' The loss without protection: a second case that considers R4.
            Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
            Dim unprotected = _Project.CaseViewModels(1)
            unprotected.GeneralViewModel.ConsiderR4 = True
            unprotected.ZonesViewModel.ZoneViewModels(0).costCs = 1000000
            Dim residual = unprotected.SRCase.Financial.CostOfResidualLoss
            Assert.True(residual > 0)
            Assert.Contains(unprotected.SRCase, financial.UnprotectedCaseList)
            financial.UnprotectedCase = unprotected.SRCase
            ' Once an unprotected case is linked, CostOfLoss can no longer be edited and takes
            ' that case's residual loss.
            Assert.False(financial.CostOfLossEnabled)
            Near(residual, financial.CostOfLoss)
            unprotected.ZonesViewModel.ZoneViewModels(0).costCs = 2000000
            ' Doubling costCs doubles the residual loss. The linked value follows it at once, with
            ' no step on the financial tab.
            Near(residual * 2, financial.CostOfLoss)
            ' A case removed before the unprotected one leaves the link on it.
            Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
            _Project.CaseViewModels(2).FinancialViewModel.UnprotectedCase = unprotected.SRCase
            _Project.SelectedIndex = 0
            ' Removing case 0 moves the third case to index 1, and its link must still reach the
            ' same SRCase object.
            Boot.GlobalCommands.RemoveCaseCommand.Execute(Nothing)
            Assert.Same(unprotected.SRCase, _Project.CaseViewModels(1).SRCase.UnprotectedCase)
        End Sub

    End Class

End Namespace
