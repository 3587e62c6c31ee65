' Selects the tables that a model classifies under one classification. Tables asks the model's
' classification data for those tables and returns them as a read-only collection. The export
' writes only the classification's integer key into a child section of the given section.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' Describes a query item to the tables, which are classified by the specified <see cref="ClassificationBase"/>.
''' </summary>
Public NotInheritable Class TableClassificationQueryItem : Inherits TableQueryItem
    Private _classification As ClassificationBase

#Region "Export"
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        Dim queryItemSection As StreamSectionWriter

        queryItemSection = New StreamSectionWriter(44, section)
        ' Only the key is stored, so a reader has to resolve it back to a classification object.
        queryItemSection.WriteInt32(_classification.Key)
        queryItemSection.Close()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return _classification
        End Get
    End Property
#End Region

#Region "Constructor"
#End Region

#Region "Methods"
    Public Overrides Function Tables(ByVal model As DataModel.Model) As TableReadOnlyCollection
        ' The result comes from the model passed in, so the same item can return different tables
        ' for different models.
        Return model.Classifications.GetClassifiedTables(Me.Classification).AsReadOnly
    End Function
#End Region
End Class

End Namespace
