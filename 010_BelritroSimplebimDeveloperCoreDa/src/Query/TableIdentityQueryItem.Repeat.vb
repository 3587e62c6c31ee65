' Selects at most one table from a model by its identity. The export writes only the identity's
' integer key into a child section. Tables looks the identity up in the model's tables and wraps
' the result in a read-only collection.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' Describes a query item to the tables.
''' </summary>
Public NotInheritable Class TableIdentityQueryItem : Inherits TableQueryItem
    Private _identity As IdentityBase

#Region "Export"
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        Dim identitySection As StreamSectionWriter

        identitySection = New StreamSectionWriter(43, section)
        identitySection.WriteInt32(_identity.Key)
        identitySection.Close()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _identity
        End Get
    End Property
#End Region

    Public Overrides Function Tables(ByVal model As DataModel.Model) As TableReadOnlyCollection
        Dim foundTable As Table = Nothing
        ' An unknown identity yields an empty collection rather than Nothing, so callers can
        ' always iterate the result.
        If Not model.Tables.TryGetTable(Me.Identity, foundTable) Then
            Return (New TableCollection).AsReadOnly
        Else
            Return New TableCollection(foundTable).AsReadOnly
        End If

    End Function

End Class
End Namespace
