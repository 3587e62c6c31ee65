Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary> 
    ''' Provides a centralized reference for IFC4 attribute identities. Use this class to access attribute identities
    ''' as fast as possible when creating IFC objects programmatically.
    ''' </summary> 
    Partial Public Class AttributeIdentities

        'Dictionary mapping BimName to the identity.
        Friend ReadOnly identitiesByBimName As New Dictionary(Of String, DataCube.Identity)

        ''' <summary>
        ''' Initializes <c>AttributeIdentities</c> by mapping all IFC4 attributes to their BimName.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Sub New()

            ' Only the first library registered as IFC4 is used, and at least one must be present
            ' when this runs.
            Dim ifc4CoreLibrary = DataCube.Libraries.ByIdentity("IFC4")(0)
            For Each property_ In ifc4CoreLibrary.properties

                ' Add throws on a repeated or null BimName, so such a name aborts construction.
                identitiesByBimName.Add(property_.BimName, property_.Identity)

            Next

        End Sub


    End Class

End Namespace
