' Fills coefficient properties on project models from lookup tables for the given standard,
' walking project, case, structure, line, line section and zone in that nesting. Each selector
' property on a model picks a row index in the named table, and that row's Value is copied only
' when the row is not marked UserSpecified. Every routine runs under On Error Resume Next, so a
' missing table, bad index or failing property skips only that statement and the rest of the
' object is still processed.
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums
Imports StrikeRisk.DAL

Namespace Helpers
    Module ProjectCleaner

        ''' <summary>
        ''' st is the standard as an integer. ModelFactory passes an SR_STANDARD value, which widens
        ''' to its underlying number.
        ''' </summary>
        Public Sub CleanProject(r As ISRDataRepository, p As SRProject, st As Integer)
            On Error Resume Next

            For Each c In p.Cases
                CleanCase(r, c, st)
            Next
        End Sub

        Public Sub CleanCase(r As ISRDataRepository, c As SRCase, st As Integer)
            On Error Resume Next

            With c
                ' For example, with ServiceLineDensity = 2, CE receives row 2's Value from
                ' ServiceLineDensityValues. An index past the last row raises an error, and only
                ' this statement is skipped.
                SetIfNotUserSpecified(.CE, r.GetSRTable(st, "ServiceLineDensityValues").SRTableRows(c.ServiceLineDensity))
                SetIfNotUserSpecified(.KS1, r.GetSRTable(st, "StructureShieldValues").SRTableRows(c.StructureShieldValue))
                SetIfNotUserSpecified(.PB, r.GetSRTable(st, "LightningProtectionSystem").SRTableRows(c.LightningProtectionSystem))
            End With

            ' Child objects are cleaned after the case's own values. Each routine reads only the
            ' object it is given, so the order does not change the results.
            For Each s In c.Structures
                CleanStructure(r, s, st)
            Next

            For Each L In c.Lines
                CleanLine(r, L, st)
            Next

            For Each z In c.Zones
                CleanZone(r, z, st)
            Next
        End Sub

        Public Sub CleanStructure(r As ISRDataRepository, s As SRStructure, st As Integer)
            On Error Resume Next

            With s
                SetIfNotUserSpecified(.Cd, r.GetSRTable(st, "LocationRelativeToSurroundings").SRTableRows(s.LocationRelativeToSurroundings))
            End With
        End Sub

        Public Sub CleanLine(r As ISRDataRepository, l As SRLine, st As Integer)
            On Error Resume Next

            With l
                SetIfNotUserSpecified(.KS3, r.GetSRTable(st, "InternalWiringType").SRTableRows(l.InternalWiringType))
                SetIfNotUserSpecified(.UW, r.GetSRTable(st, "ConnectedEquipmentWithstand").SRTableRows(l.ConnectedEquipmentWithstand))
            End With

            ' EN 62305-2 has these variables, IEC 62305-2 does not, so careful here...
            Dim LocationTable = r.GetSRTable(st, "LineLocationRelativeToSurroundings")
            ' When GetSRTable returns Nothing for this table, Cdc keeps its current value and the
            ' line sections below are still cleaned.
            If LocationTable IsNot Nothing Then
                With l
                    SetIfNotUserSpecified(.Cdc, LocationTable.SRTableRows(l.LocationRelativeToSurroundings))
                End With
            End If

            For Each ls In l.LineSections
                CleanLineSection(r, ls, st)
            Next
        End Sub

        Public Sub CleanLineSection(r As ISRDataRepository, ls As SRLineSection, st As Integer)
            On Error Resume Next
            With ls
                SetIfNotUserSpecified(.Ca, r.GetSRTable(st, "TypeOfServiceToTheStructure").SRTableRows(ls.TypeOfServiceToTheStructure))
                SetIfNotUserSpecified(.Ct, r.GetSRTable(st, "PresenceOfTransformer").SRTableRows(ls.PresenceOfTransformer))
            End With
        End Sub

        ''' <summary>
        ''' Each of the fifteen properties reads its own table, so one failing lookup skips only its
        ''' own statement.
        ''' </summary>
        Public Sub CleanZone(r As ISRDataRepository, z As SRZone, st As Integer)
            On Error Resume Next

            With z
                SetIfNotUserSpecified(.ru, r.GetSRTable(st, "TypeOfSoilOrFloor").SRTableRows(z.TypeOfSoilOrFloor))
                SetIfNotUserSpecified(.rf, r.GetSRTable(st, "RiskOfFireOrPhysicalDamage").SRTableRows(z.RiskOfFireOrPhysicalDamage))
                SetIfNotUserSpecified(.rp, r.GetSRTable(st, "FireProtectionSystem").SRTableRows(z.FireProtectionSystem))
                SetIfNotUserSpecified(.KS2, r.GetSRTable(st, "ShieldAtZoneBoundary").SRTableRows(z.ShieldAtZoneBoundary))

                SetIfNotUserSpecified(.hZ1, r.GetSRTable(st, "L1DueToSpecialHazard").SRTableRows(z.L1DueToSpecialHazard))
                SetIfNotUserSpecified(.Lt1, r.GetSRTable(st, "L1DueToStepAndTouchVoltage").SRTableRows(z.L1DueToStepAndTouchVoltage))
                SetIfNotUserSpecified(.Lf1, r.GetSRTable(st, "L1DueToFireOrPhysicalDamage").SRTableRows(z.L1DueToFireOrPhysicalDamage))
                SetIfNotUserSpecified(.Lo1, r.GetSRTable(st, "L1DueToOvervoltage").SRTableRows(z.L1DueToOvervoltage))
                SetIfNotUserSpecified(.Lf2, r.GetSRTable(st, "L2DueToFireOrPhysicalDamage").SRTableRows(z.L2DueToFireOrPhysicalDamage))
                SetIfNotUserSpecified(.Lo2, r.GetSRTable(st, "L2DueToOvervoltage").SRTableRows(z.L2DueToOvervoltage))
                SetIfNotUserSpecified(.Lf3, r.GetSRTable(st, "L3DueToFireOrPhysicalDamage").SRTableRows(z.L3DueToFireOrPhysicalDamage))
                SetIfNotUserSpecified(.hZ4, r.GetSRTable(st, "L4DueToSpecialHazard").SRTableRows(z.L4DueToSpecialHazard))
                SetIfNotUserSpecified(.Lt4, r.GetSRTable(st, "L4DueToStepAndTouchVoltage").SRTableRows(z.L4DueToStepAndTouchVoltage))
                SetIfNotUserSpecified(.Lf4, r.GetSRTable(st, "L4DueToFireOrPhysicalDamage").SRTableRows(z.L4DueToFireOrPhysicalDamage))
                SetIfNotUserSpecified(.Lo4, r.GetSRTable(st, "L4DueToOvervoltage").SRTableRows(z.L4DueToOvervoltage))
            End With
        End Sub

        ''' <summary>
        ''' When a model property is passed as the ByRef target, VB copies it in and writes the
        ''' result back through the setter after the call. So the setter runs even when the row is
        ''' UserSpecified and the value is unchanged. A Nothing row or a failing conversion of Value
        ''' is swallowed and leaves the value as it was.
        ''' </summary>
        Private Sub SetIfNotUserSpecified(ByRef target As Double, row As SRTableRow)
            Try
                If row.UserSpecified = False Then
                    target = row.Value
                End If
            Catch ex As Exception
            End Try
        End Sub
    End Module

End Namespace
