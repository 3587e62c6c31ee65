' Written for part 011, missing from the first commit: the cube overload of GetIdentity that
' Identities.ModelIdentity.vb hands on to and part 013 calls (Identities.BelritroIdentities.vb, 206 calls); the two key templates
' Constants.vb formats; the group-category column keys Classifications.vb reads. Keys follow the
' "DC:TABLE" / "DC:TABLE:COLUMN" form of the constants in Identities.vb.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    Partial Public Class Identities

        Public Const IDENTITY_KEY_BELRITRO_TABLE As String = "DC:{0}"
        Public Const IDENTITY_KEY_BELRITRO_COLUMN As String = "DC:{0}:{1}"

        ''' <summary>
        ''' Properties of the group categories that Classifications adds (classification systems, tasks,
        ''' construction assemblies and components), in the "DC:" key form of this class.
        ''' </summary>
        Public Const ColumnNameGuid As String = "DC:GUID"
        Public Const ColumnNameParentGuid As String = "DC:PARENTGUID"
        Public Const ColumnNameName As String = "DC:NAME"
        Public Const ColumnNameQuantity As String = "DC:QUANTITY"
        Public Const ColumnNameUnit As String = "DC:UNIT"
        Public Const ColumnNameStartTime As String = "DC:STARTTIME"
        Public Const ColumnNameEndTime As String = "DC:ENDTIME"
        Public Const ColumnNamePresented As String = "DC:PRESENTED"
        Public Const ColumnNamePresentationIdentity As String = "DC:PRESENTATIONIDENTITY"
        Public Const ColumnNamePresentationSource As String = "DC:PRESENTATIONSOURCE"
        Public Const ColumnNamePresentationPackage As String = "DC:PRESENTATIONPACKAGE"
        Public Const ColumnNameFilePath As String = "DC:FILEPATH"
        Public Const ColumnNameTypeIndicator As String = "DC:TYPEINDICATOR"

        ''' <summary>
        ''' Returns the identity the cube holds under key, or adds one under the vendor's own source
        ''' with the key as its name. Nothing when the key belongs to an identity that is not semantic.
        ''' </summary>
        Public Shared Function GetIdentity(key As String, cube As Cube) As SemanticIdentity
            Dim identity As IdentityBase = Nothing
            If cube.Identities.TryGetValue(key, identity) Then
                Return TryCast(identity, SemanticIdentity)
            End If
            Return cube.Identities.Add(key, key, String.Empty, GetBelritroIdenitificationSource(cube))
        End Function

    End Class

End Namespace
