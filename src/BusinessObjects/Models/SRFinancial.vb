Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' Economic evaluation of a case: the annual cost of the protection measures, CPM = CP * (i +
    ''' a + m) with the rates as fractions, against the annual loss without them (CostOfLoss, CL,
    ''' entered or taken from the unprotected case) and the residual annual loss of this case
    ''' (CRL); the saving is CL - (CPM + CRL).
    ''' </summary>
    Public Class SRFinancial
        Inherits ModelBase

        Private _InterestRate As Double
        Private _AmortizationRate As Double
        Private _MaintenanceRate As Double
        Private _CostOfLoss As Double

        Public Property InterestRate As Double
            Get
                Return _InterestRate
            End Get
            Set(value As Double)
                SetValue(_InterestRate, value, "InterestRate")
            End Set
        End Property

        Public Property AmortizationRate As Double
            Get
                Return _AmortizationRate
            End Get
            Set(value As Double)
                SetValue(_AmortizationRate, value, "AmortizationRate")
            End Set
        End Property

        Public Property MaintenanceRate As Double
            Get
                Return _MaintenanceRate
            End Get
            Set(value As Double)
                SetValue(_MaintenanceRate, value, "MaintenanceRate")
            End Set
        End Property

        Public Property CostOfLoss As Double
            Get
                Return _CostOfLoss
            End Get
            Set(value As Double)
                SetValue(_CostOfLoss, value, "CostOfLoss")
            End Set
        End Property

        <XmlIgnore>
        Public Property SRCase As SRCase

        ''' <summary>
        ''' CP: the LPS, the zones' fire, shield and shock protection and the lines' SPDs.
        ''' </summary>
        Public ReadOnly Property CostOfProtection As Double
            Get
                If SRCase Is Nothing Then Return 0
                Return SRCase.CostOfLPS +
                    (Aggregate z In SRCase.Zones Into Sum(z.CostOfFireProtection + z.CostOfShieldProtection + z.CostOfShockProtection)) +
                    (Aggregate l In SRCase.Lines Into Sum(l.CostOfServiceProtection + l.CostOfCoordinatedProtection))
            End Get
        End Property

        Public ReadOnly Property AnnualCostOfProtection As Double
            Get
                Return CostOfProtection * (_InterestRate + _AmortizationRate + _MaintenanceRate)
            End Get
        End Property

        ''' <summary>
        ''' CRL, summed over the zones from the economic (R4) components: (RA + RU) * ca + (RB + RV) *
        ''' (ca + cb + cc + cs) + (RC + RM + RW + RZ) * cs, with the zone's own values.
        ''' </summary>
        Public ReadOnly Property CostOfResidualLoss As Double
            Get
                If SRCase Is Nothing OrElse SRCase.SRProject Is Nothing Then Return 0
                Dim total As Double
                For Each z In SRCase.Zones
                    Dim ru, rv, rw, rz As Double
                    For i = 0 To SRCase.Lines.Count - 1
                        ru += z.RUR4(i)
                        rv += z.RVR4(i)
                        rw += z.RWR4(i)
                        rz += z.RZR4(i)
                    Next
                    total += (z.RAR4 + ru) * z.costCa + (z.RBR4 + rv) * (z.costCa + z.costCb + z.costCc + z.costCs) + (z.RCR4 + z.RMR4 + rw + rz) * z.costCs
                Next
                Return total
            End Get
        End Property

        Public ReadOnly Property AnnualSaving As Double
            Get
                Return _CostOfLoss - (AnnualCostOfProtection + CostOfResidualLoss)
            End Get
        End Property

        Friend Sub RaiseCalculatedChanged()
            RaisePropertyChanged("CostOfProtection")
            RaisePropertyChanged("AnnualCostOfProtection")
            RaisePropertyChanged("CostOfResidualLoss")
            RaisePropertyChanged("AnnualSaving")
        End Sub

        Protected Overrides Sub OnValueChanged(propertyName As String)
            RaisePropertyChanged("AnnualCostOfProtection")
            RaisePropertyChanged("AnnualSaving")
        End Sub

    End Class
End Namespace
