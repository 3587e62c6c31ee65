Option Strict On
Option Explicit On
Option Infer Off


Namespace DataModel


''' <summary>Represents an interface to a read-only data table in a DataCube.Library.</summary>
''' <remarks></remarks>
<System.Diagnostics.DebuggerDisplay("Name = {Name}")> _
Partial Public NotInheritable Class ReadOnlyTable
    Inherits StreamTable

    ''' <summary>Gets the type of the instance.</summary>
    Public Overrides ReadOnly Property TableType As TableType
        Get
            ' Always reports ReadOnly, whatever the table's state, since unlike Rows it does not
            ' call CheckDisposed.
            Return DataModel.TableType.[ReadOnly]

        End Get
    End Property

    ''' <summary>Gets a value that allows access to the containing rows.</summary>
    Public Overrides ReadOnly Property Rows As TableRowCollection
        Get
            '   check load state
            Me.CheckDisposed()

            '   o
            Return Me.ReadOnlyRows

        End Get
    End Property

    '   x   TryGetRow
    Friend Overrides Function TryGetRow(ByVal rowKeyValue As Integer, ByRef item As Row) As Boolean
        '   o
        Dim row As ReadOnlyRow

        '   try get the row
        If Not Me.ReadOnlyRows.TryGetReadOnlyRow(rowKeyValue, row) Then
            ' On a miss, item is left as the caller passed it, and the public RowKey overload
            ' passes that result straight through.
            Return False

        End If

        '   set row
        item = row

        '   o
        Return True

    End Function

    ''' <summary>Attempts to find the specified row in the instance.</summary>
    ''' <param name="key">Key of the row.</param>
    Public Overrides Function TryGetRow(ByVal key As Identification.RowKey, ByRef item As Row) As Boolean
        '   get the row
        Return Me.TryGetRow(key.Value, item)

    End Function


End Class


End Namespace
