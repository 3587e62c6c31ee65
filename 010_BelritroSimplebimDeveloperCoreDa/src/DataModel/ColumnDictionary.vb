Imports System.Collections.Generic

Namespace DataModel

    ''' <summary>
    '''     A dictionary of columns keyed by an integer.
    ''' </summary>
    Friend Class ColumnDictionary
        Inherits Dictionary(Of Integer, ColumnBase)

        ''' <summary>
        ''' This adds no members of its own. It gives Dictionary(Of Integer, ColumnBase) a named
        ''' internal type.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(capacity As Integer)
            MyBase.New(capacity)
        End Sub
    End Class
End Namespace
