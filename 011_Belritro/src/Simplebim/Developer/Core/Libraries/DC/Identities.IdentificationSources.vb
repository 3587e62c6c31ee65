' Returns identification sources stored in a cube, creating and registering each one the first
' time it is asked for. Each cube getter looks the source up by a key held in resources and, if it
' is missing, adds it with a name, a semantic level and a URI. Later calls therefore get the
' stored entry back. The Model overloads pass model.Cube to the matching cube getter.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.GroupRepositories

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
Partial Public Class Identities

    Private Sub New()
        ' prevent static class from being instanciated.
    End Sub

#Region "IdentificationSource"

    ''' <summary>
    ''' Goes through model.Cube, so it returns the same entry as the cube overload for that model's
    ''' cube.
    ''' </summary>
    Public Shared Function GetBelritroIdenitificationSource(model As Model) As Identification.IdentificationSource
        Return GetBelritroIdenitificationSource(model.Cube)
    End Function

    Public Shared Function GetBelritroIdenitificationSource(cube As Cube) As Identification.IdentificationSource
        Dim identificationSource As Identification.IdentificationSource = Nothing
        ' The lookup runs before Add so each key holds a single entry, and a repeat call returns
        ' the stored source instead of adding another.
        If cube.IdentificationSources.TryGetValue(My.Resources.Identities_IdentificationSourceGuid, identificationSource) Then
            Return identificationSource
        Else
            ' Registered with the strict semantic level, while the ISO and 15004-3 sources below
            ' use weak.
            Return cube.IdentificationSources.Add(My.Resources.Identities_IdentificationSourceGuid, My.Resources.Identities_IdentificationSourceName, Identification.SemanticLevel.strict, New Uri(My.Resources.Identities_IdentificationSourceUri))
        End If
    End Function

    Public Shared Function GetIsoIdenitificationSource(model As Model) As Identification.IdentificationSource
        Return GetIsoIdenitificationSource(model.Cube)
    End Function

    Public Shared Function GetIsoIdenitificationSource(cube As Cube) As Identification.IdentificationSource
        Dim identificationSource As Identification.IdentificationSource = Nothing
        ' The key is the ISO name resource, and Add receives that same resource as both key and
        ' name, so a later lookup finds what was created.
        If cube.IdentificationSources.TryGetValue(My.Resources.Identities_IsoIdentificationSourceName, identificationSource) Then
            Return identificationSource
        Else
            Return cube.IdentificationSources.Add(My.Resources.Identities_IsoIdentificationSourceName, My.Resources.Identities_IsoIdentificationSourceName, Identification.SemanticLevel.weak, New Uri(My.Resources.Identities_IsoIdentificationSourceUri))
        End If
    End Function

    Public Shared Function GetBsiIdentificationSource(cube As Cube) As Identification.IdentificationSource
        Dim identificationSource As Identification.IdentificationSource = Nothing
        If cube.IdentificationSources.TryGetValue(My.Resources.Identities_15004_3IdentificationSourceGuid, identificationSource) Then
            Return identificationSource
        Else
            ' The same URI resource is passed to Add twice, and the lookup key is the 15004-3 Guid
            ' resource.
            Return cube.IdentificationSources.Add(My.Resources.Identities_15004_3IdentificationSourceGuid, My.Resources.Identities_15004_3IdentificationSourceName, Identification.SemanticLevel.weak, New Uri(My.Resources.Identities_15004_3IdentificationSourceUri), New Uri(My.Resources.Identities_15004_3IdentificationSourceUri))
        End If
    End Function

#End Region

End Class
End Namespace
