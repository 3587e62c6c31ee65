Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Geometry3D

    Partial Public Class Bucket3D



#Region "Private Members"

        Private actor3DComponent As I3DComponent 'the parent of this data group
        Private viewPortIndex As Integer 'this group's index within the list of data groups

        Private renderedObjects As ActorKeyValueCollection
        Private visibleObjects As ActorKeyValueCollection
        Private selectedObjects As ActorKeyValueCollection
        Private highlightedObjects As ActorKeyValueCollection

        Private decoration3DMaterials As Dictionary(Of Integer, ActorMaterials)

#Region "Display Offset Offset"
        ''' <summary>
        ''' A zero component means that axis has no offset. setBucketOrigin relies on this to tell
        ''' when it has to take a first offset.
        ''' </summary>
        Private displayOffset As Vector3
#End Region

#End Region

#Region "Update Methods"





        ''' <summary>
        ''' This only hides visible keys that are missing from actors. It never adds or shows
        ''' anything.
        ''' </summary>
        Public Sub UpdateBucket(ByVal actors As ActorKeyValueCollection)

            Dim toHide As New ActorKeyValueCollection

            For Each key As Integer In visibleObjects
                If Not actors.Contains(key) Then
                    toHide.Add(key)
                End If
            Next

            ' Removal is done in a second pass so visibleObjects is not changed while it is being
            ' enumerated.
            For Each key As Integer In toHide
                visibleObjects.Remove(key)
                setVisibility(key, False)
            Next

        End Sub




#End Region

#Region "Enumeration Methods"



#End Region


    End Class
End Namespace
