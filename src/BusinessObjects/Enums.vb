Namespace Global.StrikeRisk.BusinessObjects
    ''' <summary>
    ''' Routing of a line section (TypeOfServiceToTheStructure), as the rows of its table.
    ''' </summary>
    Public Enum ServiceType
        OverheadService = 0
        BuriedService = 1
    End Enum

    ''' <summary>
    ''' Where a zone lies (SRZone.ZoneLocation), as the rows of the ZoneLocation table.
    ''' </summary>
    Public Enum ZoneLocations
        InsideStructure = 0
        OutsideStructure = 1
    End Enum

    ''' <summary>
    ''' The inside location under the name the protection screen uses.
    ''' </summary>
    Public Enum enuZoneLocation
        Inside = ZoneLocations.InsideStructure
    End Enum

    ''' <summary>
    ''' Plan shape of a structure (SRStructure.Shape); it decides how the dimensions are read.
    ''' </summary>
    Public Enum StructureShape
        rctangular = 0
        LShape = 1
        TShape = 2
        circular = 3
        userDefined = 4
    End Enum
End Namespace
