' Query item standing for one fixed table. It writes that table's key into its own stream
' sub-section, and its table list is just that table.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    Public NotInheritable Class TableInstanceQueryItem
        Inherits TableQueryItem

        Public ReadOnly Property Table As Table

        Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
            ' The nested section holds only the key and is closed straight away.
            Dim tableSection As New StreamSectionWriter(42, section)
            tableSection.PushInt32(Table.Key)
            tableSection.Close()
        End Sub

        Public Overrides Function Tables(ByVal model As Model) As TableReadOnlyCollection
            ' The model is ignored; the result always has exactly one table.
            Return (New TableCollection(Table)).AsReadOnly()
        End Function
    End Class
End Namespace
