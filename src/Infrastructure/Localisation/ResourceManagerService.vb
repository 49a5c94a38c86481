Imports System.Resources

Namespace Global.StrikeRisk.Infrastructure.Localisation

    ''' <summary>
    ''' Reads the resource sets embedded in this assembly under their own names (CoreStrings.resources,
    ''' CoreFiles.resources), for the current UI culture.
    ''' </summary>
    Public Class ResourceManagerService
        Implements IResourceManagerService

        Private ReadOnly _ResourceManagers As New Dictionary(Of String, ResourceManager)

        Public Function GetResourceString(ByVal ResourceSet As String, ByVal Key As String) As String Implements IResourceManagerService.GetResourceString
            Dim manager As ResourceManager = Nothing
            SyncLock _ResourceManagers
                If Not _ResourceManagers.TryGetValue(ResourceSet, manager) Then
                    manager = New ResourceManager(ResourceSet, GetType(ResourceManagerService).Assembly)
                    _ResourceManagers.Add(ResourceSet, manager)
                End If
            End SyncLock
            Return manager.GetString(Key)
        End Function

    End Class

End Namespace
