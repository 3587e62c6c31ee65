' Event data carrying the added RowGroupCategory, readable through Category.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Public Class RowGroupCategoryAddedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal category As RowGroupCategory)
            ' m_category and m_Category name the same field, since Visual Basic identifiers ignore
            ' case.
            Me.m_category = category
        End Sub

        Private m_Category As RowGroupCategory
        Public ReadOnly Property Category() As RowGroupCategory
            Get
                Return Me.m_Category
            End Get
        End Property
    End Class

End Namespace
