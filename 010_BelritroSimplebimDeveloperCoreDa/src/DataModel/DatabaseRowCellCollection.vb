Imports System.Runtime.CompilerServices

Namespace DataModel
    ''' <summary>
    ''' Extention of RowCellCollection for Storage facility.
    ''' </summary>
    Public MustInherit Class DatabaseRowCellCollection
        Inherits RowCellCollection

        ''' <summary>
        ''' Initializes database based collection.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub New(ByVal parent As Row)
            ' Passes the owning row to the base collection. This class adds no state of its own.
            MyBase.New(parent)

        End Sub

    End Class
End Namespace
