' The base that CellReferenceCollection.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Holds only MustOverride members, so each derived collection supplies all storage and lookup.
    ''' Code holding this base type can ask for the count, test a cell by table, column and row id,
    ''' and get references without knowing the concrete collection.
    ''' </summary>
    Friend MustInherit Class CellReferenceCollectionBase

        Friend MustOverride ReadOnly Property Count As Int32
        Friend MustOverride Function Contains(ByVal tableId As Int32, ByVal columnId As Int32, ByVal rowId As Int32) As Boolean
        Friend MustOverride Sub Close()
        Friend MustOverride Sub Deflate()
        ''' <summary>
        ''' The RowReferences overloads differ only in their arguments: none, a table id, a table
        ''' and column id, or a classification and identity with a model.
        ''' </summary>
        Friend MustOverride ReadOnly Property RowReferences As ReferenceValueList
        Friend MustOverride ReadOnly Property RowReferences(ByVal tableId As Int32) As ReferenceValueList
        Friend MustOverride ReadOnly Property RowReferences(ByVal tableId As Int32, ByVal columnId As Int32) As ReferenceValueList
        Friend MustOverride ReadOnly Property RowReferences(ByVal classification As ClassificationBase, ByVal identity As IdentityBase, ByVal dataModel As Model) As ReferenceValueList
        Friend MustOverride ReadOnly Property IdentityRowReferences(ByVal identity As IdentityBase, ByVal dataModel As Model) As ReferenceValueList
        ''' <summary>
        ''' Both cell lists need a Model argument.
        ''' </summary>
        Friend MustOverride ReadOnly Property AvailableCells(ByVal dataModel As Model) As List(Of Cell)
        Friend MustOverride ReadOnly Property CellReferences(ByVal dataModel As Model) As List(Of CellReference)

    End Class

End Namespace
