Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' Handed to CoreViewModel and AboutViewModel, which call none of its members; it checks nothing.
    ''' </summary>
    Public Interface ILicenseService2
    End Interface

    Public Class LicenseService2
        Implements ILicenseService2
    End Class

End Namespace
