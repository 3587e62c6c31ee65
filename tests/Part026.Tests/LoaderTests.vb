Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Xunit

Public Class LoaderTests

    ''' <summary>
    ''' One empty list serves as both name arguments to Load.
    ''' </summary>
    Private Shared ReadOnly NoNames As New List(Of String)

    <Fact>
    Public Sub LoaderTellsTheIfc2x3LayersAndTemplateApartByGuid()
        Dim loader As New ModuleLoader()
        loader.Load(NoNames, NoNames)

        ' BasicObjectColorsLayer had an empty Guid, FlatLayer and FlatSpecialLayer the all-zero one.
        For Each name As String In {"BasicObjectColorsLayer", "FlatColumnLayer", "JumpLayer", "OpenLayer", "PlainLayer",
                                    "FlatLayer", "FlatSpecialLayer"}
            ' Assert.Single fails unless exactly one loaded layer info has this type name.
            Dim info As ModuleInfo = Assert.Single(loader.LayerInfoCollection.Where(Function(i) i.Type.Name = name))
            ' The lookup by that info's Guid must return the same type, so two layers sharing a
            ' Guid would fail here.
            Assert.Equal(name, loader.GetLayer(info.Guid).GetType().Name)
        Next
        ' Templates are looked up by Guid through GetTemplate.
        Assert.Equal("AddReferenceGeometryForContainersTemplate", loader.GetTemplate(New Guid("838E5B12-DDC3-40c4-8A35-F83CFA7FAAC0")).GetType().Name)
    End Sub

End Class
