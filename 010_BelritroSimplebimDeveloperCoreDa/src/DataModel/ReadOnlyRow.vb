Option Strict On
Option Explicit On
Option Infer Off


Namespace DataModel


''' <summary>Represents a read-only basic data row in a DataCube.ReadOnlyTable.</summary>
''' <remarks>Inherited independent type - Reason: LSP</remarks>
Public NotInheritable Class ReadOnlyRow
    Inherits StreamRow

    '   -   ReadOnlyRow
    Friend Sub New(ByVal parent As ReadOnlyTable, ByVal sourceRow As DataModel.StreamRow)
        '   inherited method
        MyBase.New(parent, sourceRow)

    End Sub

    '   -   ReadOnlyRow
    Friend Sub New(ByVal parent As ReadOnlyTable, ByVal keyValue As Integer, ByVal startPosition As Long)
        '   inherited
        MyBase.New(parent, keyValue, startPosition)

    End Sub

    ''' <summary>Gets the cell collection of the row.</summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Cells As RowCellCollection
        Get
            ' Every read builds a new collection over this row, so two reads of Cells never return
            ' the same instance.
            Return New ReadOnlyRowCellCollection(Me)

        End Get
    End Property


End Class


End Namespace
