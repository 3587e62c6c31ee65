Imports System.Runtime.CompilerServices

Namespace DataModel
    ''' <summary>
    ''' Extention of RowCollection for Storage facility.
    ''' </summary>
    Public MustInherit Class DatabaseTableRowCollection
        Inherits TableRowCollection

        ''' <summary>
        ''' Initializes collection
        ''' </summary>
        ''' <param name="table"></param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub New(ByVal table As Table)
            ' Passes the owning table to the base collection. This class adds no state of its own.
            MyBase.New(table)

        End Sub

    End Class
End Namespace
