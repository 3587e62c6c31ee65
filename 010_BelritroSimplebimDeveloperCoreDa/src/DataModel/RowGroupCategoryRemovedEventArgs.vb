' Event data for a row group category removal that carries a ClassificationBase rather than a
' RowGroupCategory, set once at construction and read-only afterward.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Public Class RowGroupCategoryRemovedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal classification As ClassificationBase)
            Me.m_classification = classification
        End Sub

        Private m_classification As ClassificationBase
        Public ReadOnly Property Classification() As ClassificationBase
            Get
                Return Me.m_classification
            End Get
        End Property
    End Class

End Namespace
