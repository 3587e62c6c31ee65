Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Specifies the reference of a <see cref="ResultValue"/>.
    ''' </summary>
    Public Class ResultValueRef
        Inherits ResultValueRefBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultValueRef"/>.
        ''' </summary>
        ''' <param name="resultSetId">Specifies the unique identifier of a {summary:node}.</param>
        ''' <param name="table">Specifies the unique identifier of a {summary:table}.</param>
        ''' <param name="column">Specifies the unique identifier of the column of a {summary:table}.</param>
        ''' <param name="row">Specifies the index of the row related to a {summary:table}.</param>
        Public Sub New(ByVal resultSetId As Int32, ByVal table As Int32, ByVal column As Int32, ByVal row As Int32)
            ' resultSetId, table, column and row go to the base in this order; all are Int32, so a
            ' swapped argument still compiles.
            MyBase.New(resultSetId, table, column, row)
            Return
        End Sub

#End Region

    End Class

End Namespace
