' Selects the tables that a given classification applies to. It writes itself as a stream
' subsection with tag 44 that holds the classification key's integer value. The tables are found
' in whichever model is passed in, so one item can be evaluated against different models. Equality
' depends on the classification object itself rather than its key.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query

    Partial Public NotInheritable Class TableClassificationQueryItem
        Inherits TableQueryItem

        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
            Dim classificationSection As New StreamSectionWriter(44, section)
            classificationSection.WriteInt32(Classification.Key.Value)
            classificationSection.Close()
        End Sub

        Public ReadOnly Property Classification As ClassificationBase

        Public Sub New(classification As ClassificationBase)
            Me.Classification = classification
        End Sub

        Public Overrides Function Tables(model As Model) As TableReadOnlyCollection
            Return model.Classifications.GetClassifiedTables(Classification).AsReadOnly()
        End Function

        Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
            If TypeOf other IsNot TableClassificationQueryItem Then
                Return False
            End If
            Dim otherClassifiedTables As TableClassificationQueryItem = other

            ' Is compares references, so two items holding different classification objects with
            ' the same key are unequal, unlike Actor3DQueryItem, which compares key values.
            Return Classification Is otherClassifiedTables.Classification
        End Function

        Public Overrides Function Clone() As QueryItemBase
            Return New TableClassificationQueryItem(Classification)
        End Function

    End Class

End Namespace
