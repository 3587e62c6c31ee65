' Abstract base for indexes that return ReferenceValueList results looked up by one integer key,
' by two integer keys, or by a classification, identity and model, and that list the related cells
' for a model. Subclasses supply all storage, lookups, counting, Close and Deflate. The base
' itself holds only an index number, which is fixed at construction.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.ReferencedByIndexes

    Friend MustInherit Class ReferencedByIndexBase
        ''' <summary>
        ''' Constant shared with subclasses for their own use; the base never reads it.
        ''' </summary>
        Protected Const BlockSize As Integer = 10

        Private mIndex As Integer

        Friend MustOverride ReadOnly Property Count As Integer

        Friend MustOverride Function Contains(first As Integer, second As Integer, third As Integer) As Boolean

        Friend MustOverride Sub Close()

        Friend MustOverride Sub Deflate()

        Friend MustOverride ReadOnly Property AllReferencedByRows As ReferenceValueList

        ''' <summary>
        ''' The three Default overloads let callers write index(first), index(first, second) or
        ''' index(classification, identity, model) directly on an instance.
        ''' </summary>
        Default Friend MustOverride ReadOnly Property ReferencedByRows(first As Integer) As ReferenceValueList

        Default Friend MustOverride ReadOnly Property ReferencedByRows(first As Integer, second As Integer) As ReferenceValueList

        Default Friend MustOverride ReadOnly Property ReferencedByRows(classification As ClassificationBase, identity As IdentityBase, model As Model) As ReferenceValueList

        Friend MustOverride ReadOnly Property ReferencedByCells(model As Model) As List(Of Cell)

        ''' <summary>
        ''' The index number is set once here and exposed read-only through Index.
        ''' </summary>
        Friend Sub New(index As Integer)
            Me.mIndex = index
        End Sub

        Friend ReadOnly Property Index As Integer
            Get
                Return Me.mIndex
            End Get
        End Property
    End Class
End Namespace
