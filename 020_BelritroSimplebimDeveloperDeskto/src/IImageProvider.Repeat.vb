Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query

''' <summary>Provides images of objects inside the data cube.</summary>
Public Interface IImageProvider

    ''' <summary>Get model image.</summary>
    Function GetModelImage(ByVal model As Model, ByVal size As ImageSize) As Bitmap

    ''' <summary>Get image of a table.</summary>
    Function GetTableImage(ByVal table As Table, ByVal size As ImageSize) As Bitmap

    ''' <summary>Returns a copy of the standard generic table image.</summary>
    Function GetTableImage(ByVal size As ImageSize) As Bitmap

    ''' <summary>Returns a copy of the standard generic table with reference geometry image.</summary>
    Function GetTableWithReferenceGeometryImage(ByVal size As ImageSize) As Bitmap

    ''' <summary>Gets empty table image.</summary>
    Function GetEmptyTableImage(ByVal size As ImageSize) As Bitmap

    ''' <summary>Get column image.</summary>
    Function GetColumnImage(ByVal column As ColumnBase, ByVal size As ImageSize) As Bitmap

    ''' <summary>Returns generic column image.</summary>
    Function GetColumnImage(ByVal size As ImageSize) As Bitmap

    ''' <summary>Gets empty column image.</summary>
    Function GetEmptyColumnImage(ByVal size As ImageSize) As Bitmap

    ''' <summary>Get row image.</summary>
    Function GetRowImage(ByVal row As Row, ByVal size As ImageSize) As Bitmap

    ''' <summary>Returns a copy of the standard row collection image.</summary>
    Function GetRowCollectionImage(ByVal rowCollection As RowCollection, ByVal size As ImageSize) As Bitmap

    ''' <summary>Get cell image.</summary>
    Function GetCellImage(ByVal cell As Cell, ByVal size As ImageSize) As Bitmap

    ''' <summary>Get value image.</summary>
    Function GetValueImage(ByVal value As CellValueBase, ByVal size As ImageSize) As Bitmap

    ''' <summary>Get cell image.</summary>
    Function GetCellImage(ByVal column As ColumnBase, ByVal size As ImageSize) As Bitmap

End Interface
