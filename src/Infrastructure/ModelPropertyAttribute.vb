Namespace Global.StrikeRisk.Infrastructure

    ''' <summary>
    ''' Marks a view-model property that reads or writes its model directly.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class ModelPropertyAttribute
        Inherits Attribute
    End Class

End Namespace
