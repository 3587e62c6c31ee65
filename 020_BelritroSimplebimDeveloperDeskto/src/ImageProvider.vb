' Supplies bitmaps for data-model objects (models, tables, columns, rows, row collections, cells
' and cell values) at a requested ImageSize. Each method that takes an object first asks an
' optional custom IImageProvider given to the constructor. Only when there is no custom provider,
' or it returns Nothing, does the method fall back to built-in images from My.Resources. The table
' and column fallbacks choose a variant from the object's state and then delegate to size-only
' methods, which never consult the custom provider. The custom provider is set once at
' construction and is the only state the class holds.
Option Explicit On
Option Infer Off
Option Strict On
#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

#End Region
Public Class ImageProvider
    Implements IImageProvider

#Region "Private properties"

    ''' <summary>
    ''' Optional delegate that every object-based method consults first. Nothing means only the
    ''' built-in resources are used. Only the constructors assign it, so it stays fixed for the life
    ''' of the instance.
    ''' </summary>
    Private _CustomImageProvider As IImageProvider

#End Region

    ''' <summary>
    ''' Creates a provider that relies entirely on the built-in resources.
    ''' </summary>
    Public Sub New()
        _CustomImageProvider = Nothing
    End Sub

    ''' <summary>
    ''' Passing Nothing here behaves exactly like the parameterless constructor, because every
    ''' method tests the field for Nothing before calling through it.
    ''' </summary>
    Public Sub New(ByVal customImageProvider As IImageProvider)
        _CustomImageProvider = customImageProvider
    End Sub

#Region "DataModel"

    ''' <summary>
    ''' A non-Nothing result from the custom provider is returned unchanged. Otherwise the
    ''' size-based branch below runs in its place.
    ''' </summary>
    Public Function GetModelImage(ByVal model As Model, ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetModelImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetModelImage(model, size)
        End If

        ' If no custom provider or specified modelnot supported by custom image provider

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then
            Select Case size
                Case ImageSize.Size16

                Case ImageSize.Size24

                Case ImageSize.Size32

                Case ImageSize.Size48

                Case ImageSize.Size64

                Case ImageSize.Size128

                Case ImageSize.Size256

            End Select

        End If


        Return image
    End Function

#End Region

#Region "DataTable"

    ''' <summary>
    ''' Custom provider first; when it gives nothing, one of three built-in table images is chosen
    ''' from the table's state.
    ''' </summary>
    Public Function GetTableImage(ByVal table As Table, size As ImageSize) As Bitmap Implements IImageProvider.GetTableImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetTableImage(table, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            ' IsEmpty is tested before HasReferenceGeometry3D, so a table that is both empty and
            ' has 3D reference geometry gets the empty-table image. Only a non-empty table with
            ' geometry reaches GetTableWithReferenceGeometryImage, and every other table gets the
            ' plain image.
            If table.IsEmpty Then
                Return GetEmptyTableImage(size)
            ElseIf table.HasReferenceGeometry3D Then
                Return GetTableWithReferenceGeometryImage(size)
            Else
                Return GetTableImage(size)
            End If
        End If

        Return image
    End Function


    ''' <summary>
    ''' Size-only overload and the default for a non-empty table without reference geometry. It maps
    ''' the size straight to a resource and never consults the custom provider, so callers can use
    ''' it to get the built-in image directly.
    ''' </summary>
    Public Function GetTableImage(ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetTableImage
        Dim image As Bitmap

        Select Case size
            Case ImageSize.Size16
                image = My.Resources.Table16
            Case ImageSize.Size24

            Case ImageSize.Size32

            Case ImageSize.Size48

            Case ImageSize.Size64

            Case ImageSize.Size128

            Case ImageSize.Size256

        End Select

        Return image
    End Function

    ''' <summary>
    ''' Size-only image for tables that carry 3D reference geometry. Like the other size-only
    ''' methods, it ignores the custom provider.
    ''' </summary>
    Public Function GetTableWithReferenceGeometryImage(ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetTableWithReferenceGeometryImage
        Dim image As Bitmap

        Select Case size
            Case ImageSize.Size16
                image = My.Resources.TableWithReferenceGeometry16
            Case ImageSize.Size24

            Case ImageSize.Size32

            Case ImageSize.Size48

            Case ImageSize.Size64

            Case ImageSize.Size128

            Case ImageSize.Size256

        End Select

        Return image
    End Function


    ''' <summary>
    ''' Size-only image for empty tables, reached from GetTableImage(table) before the geometry
    ''' check is made.
    ''' </summary>
    Public Function GetEmptyTableImage(ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetEmptyTableImage
        Dim image As Bitmap

        Select Case size
            Case ImageSize.Size16
                image = My.Resources.EmptyTable16
            Case ImageSize.Size24

            Case ImageSize.Size32

            Case ImageSize.Size48

            Case ImageSize.Size64

            Case ImageSize.Size128

            Case ImageSize.Size256

        End Select

        Return image
    End Function

#End Region

#Region "DataColumn"

    ''' <summary>
    ''' Custom provider first. The fallback decides only on whether the column has values and then
    ''' delegates to one of the size-only column methods.
    ''' </summary>
    Public Function GetColumnImage(ByVal column As ColumnBase, ByVal size As ImageSize) As System.Drawing.Bitmap Implements IImageProvider.GetColumnImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetColumnImage(column, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            ' Example: with no custom provider, a column whose HasValues is False goes to
            ' GetEmptyColumnImage, so at Size16 it returns EmptyColumn16 rather than Column16.
            If column.HasValues Then
                Return GetColumnImage(size)
            Else
                Return GetEmptyColumnImage(size)
            End If
        End If

        Return image
    End Function


    ''' <summary>
    ''' Size-only default image for a column that has values. It does not consult the custom
    ''' provider.
    ''' </summary>
    Public Function GetColumnImage(ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetColumnImage
        Dim image As Bitmap

        Select Case size
            Case ImageSize.Size16
                image = My.Resources.Column16
            Case ImageSize.Size24

            Case ImageSize.Size32

            Case ImageSize.Size48

            Case ImageSize.Size64

            Case ImageSize.Size128

            Case ImageSize.Size256

        End Select

        Return image
    End Function


    ''' <summary>
    ''' Size-only image for a column without values.
    ''' </summary>
    Public Function GetEmptyColumnImage(ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetEmptyColumnImage
        Dim image As Bitmap

        Select Case size
            Case ImageSize.Size16
                image = My.Resources.EmptyColumn16
            Case ImageSize.Size24

            Case ImageSize.Size32

            Case ImageSize.Size48

            Case ImageSize.Size64

            Case ImageSize.Size128

            Case ImageSize.Size256

        End Select

        Return image
    End Function

#End Region

#Region "DataRow"

    ''' <summary>
    ''' Unlike the table and column methods, this fallback picks the resource inline rather than
    ''' through a size-only overload. It also does not look at the row's contents.
    ''' </summary>
    Public Function GetRowImage(ByVal row As Row, ByVal size As ImageSize) As System.Drawing.Bitmap Implements IImageProvider.GetRowImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetRowImage(row, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            Select Case size
                Case ImageSize.Size16
                    image = My.Resources.Row16
                Case ImageSize.Size24

                Case ImageSize.Size32

                Case ImageSize.Size48

                Case ImageSize.Size64

                Case ImageSize.Size128

                Case ImageSize.Size256

            End Select
        End If

        Return image
    End Function

    ''' <summary>
    ''' Same pattern as GetRowImage: custom provider first, then an inline size-based resource that
    ''' ignores the collection's contents.
    ''' </summary>
    Public Function GetRowCollectionImage(ByVal rowCollection As RowCollection, size As ImageSize) As Bitmap Implements IImageProvider.GetRowCollectionImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetRowCollectionImage(rowCollection, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            Select Case size
                Case ImageSize.Size16
                    image = My.Resources.RowCollection16
                Case ImageSize.Size24

                Case ImageSize.Size32

                Case ImageSize.Size48

                Case ImageSize.Size64

                Case ImageSize.Size128

                Case ImageSize.Size256

            End Select
        End If

        Return image
    End Function

#End Region

#Region "DataCell"

    ''' <summary>
    ''' In the fallback, the Return statements leave the method at once. For Size16 the result
    ''' therefore depends only on the cell's value type, and the final Return image is not reached.
    ''' </summary>
    Public Function GetCellImage(ByVal cell As Cell, ByVal size As ImageSize) As Bitmap Implements IImageProvider.GetCellImage
        Dim image As Bitmap

        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetCellImage(cell, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then
            Select Case size
                Case ImageSize.Size16
                    ' Single reference values and reference value lists share the Properties16
                    ' image. Any other value, including a Nothing value, fails both TypeOf tests
                    ' and gets Cell16.
                    If TypeOf cell.Value Is CellValues.ReferenceValue Then
                        Return My.Resources.Properties16
                    Else

                        If TypeOf cell.Value Is CellValues.ReferenceValueList Then
                            Return My.Resources.Properties16
                        Else
                            Return My.Resources.Cell16
                        End If
                    End If
            End Select

        End If

        Return image
    End Function


    ''' <summary>
    ''' Applies the same type test as GetCellImage(cell) to a standalone value, so a cell and its
    ''' value resolve to the same default image.
    ''' </summary>
    Public Function GetValueImage(ByVal value As CellValueBase, size As ImageSize) As System.Drawing.Bitmap Implements IImageProvider.GetValueImage
        Dim image As Bitmap
        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetValueImage(value, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            ' Default
            Select Case size
                Case ImageSize.Size16
                    If TypeOf value Is CellValues.ReferenceValue Then
                        Return My.Resources.Properties16
                    Else
                        If TypeOf value Is CellValues.ReferenceValueList Then
                            Return My.Resources.Properties16
                        Else
                            Return My.Resources.Cell16
                        End If
                    End If
            End Select
        End If

        Return image
    End Function

    ''' <summary>
    ''' Column-level variant of the cell image. Example: with no custom provider and Size16, a
    ''' ReferenceColumn returns Properties16, matching what its reference values would get, while
    ''' any other column type returns Cell16.
    ''' </summary>
    Public Function GetCellImage(column As ColumnBase, size As ImageSize) As System.Drawing.Bitmap Implements IImageProvider.GetCellImage
        Dim image As Bitmap
        If _CustomImageProvider IsNot Nothing Then
            image = _CustomImageProvider.GetCellImage(column, size)
        End If

        If _CustomImageProvider Is Nothing OrElse image Is Nothing Then

            Select Case size
                Case ImageSize.Size16
                    If TypeOf column Is Columns.ReferenceColumn Then
                        Return My.Resources.Properties16
                    Else
                        Return My.Resources.Cell16
                    End If

            End Select

        End If

        Return image
    End Function

#End Region
End Class
