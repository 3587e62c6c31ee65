' Contract for supplying bitmaps at a requested ImageSize for data-cube objects: models, tables,
' columns, rows, row collections, cells and cell values. Tables and columns also have size-only
' and empty variants, and tables have one with reference geometry.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports System.Drawing

Public Interface IImageProvider

#Region "Methods"
    Function GetModelImage(model As Model, size As ImageSize) As Bitmap

    Function GetTableImage(table As Table, size As ImageSize) As Bitmap
    Function GetTableImage(size As ImageSize) As Bitmap
    Function GetTableWithReferenceGeometryImage(size As ImageSize) As Bitmap
    Function GetEmptyTableImage(size As ImageSize) As Bitmap

    Function GetColumnImage(column As ColumnBase, size As ImageSize) As Bitmap
    Function GetColumnImage(size As ImageSize) As Bitmap
    Function GetEmptyColumnImage(size As ImageSize) As Bitmap

    Function GetRowImage(row As Row, size As ImageSize) As Bitmap
    Function GetRowCollectionImage(rowCollection As RowCollection, size As ImageSize) As Bitmap

    Function GetCellImage(cell As Cell, size As ImageSize) As Bitmap
    Function GetValueImage(value As CellValueBase, size As ImageSize) As Bitmap

    ''' <summary>
    ''' Second GetCellImage overload, keyed by a column rather than a cell; the compiler picks the
    ''' overload from the argument type.
    ''' </summary>
    Function GetCellImage(column As ColumnBase, size As ImageSize) As Bitmap
#End Region
End Interface
