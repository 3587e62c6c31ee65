' Event data pairing a column with a classification for an addition notification, both captured by
' the Friend constructor and exposed only through read-only getters.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Public Class ColumnClassificationAddedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal item As ColumnBase, ByVal classification As ClassificationBase)
            Me.m_Table = item
            Me.m_Classification = classification
        End Sub

        Private m_Table As ColumnBase
        ''' <summary>
        ''' Table returns the ColumnBase passed in as item, not a table object.
        ''' </summary>
        Public ReadOnly Property Table() As ColumnBase
            Get
                Return Me.m_Table
            End Get
        End Property

        Private m_Classification As ClassificationBase
        Public ReadOnly Property Classification() As ClassificationBase
            Get
                Return Me.m_Classification
            End Get
        End Property
    End Class

End Namespace
