' Summary figures: for each of R1 to R4 a tolerable, direct, indirect and total Double, all
' settable, plus three colour strings and read-only Standard and Consider flags.
Namespace ViewModels
    Public Interface ISummaryViewModel
        Property R1Tolerable As Double
        Property R1Direct As Double
        Property R1Indirect As Double
        Property R1Total As Double

        Property R2Tolerable As Double
        Property R2Direct As Double
        Property R2Indirect As Double
        Property R2Total As Double

        Property R3Tolerable As Double
        Property R3Direct As Double
        Property R3Indirect As Double
        Property R3Total As Double

        Property R4Tolerable As Double
        Property R4Direct As Double
        Property R4Indirect As Double
        Property R4Total As Double

        ReadOnly Property Standard As Integer

        ''' <summary>
        ''' The colour strings are settable here but read-only in IDetailsViewModel, and
        ''' ZeroRiskColour appears only in this interface.
        ''' </summary>
        Property TolerableRiskColour As String
        Property ExcessiveRiskColour As String
        Property ZeroRiskColour As String

        ReadOnly Property ConsiderR1 As Boolean
        ReadOnly Property ConsiderR2 As Boolean
        ReadOnly Property ConsiderR3 As Boolean
        ReadOnly Property ConsiderR4 As Boolean

    End Interface
End Namespace
