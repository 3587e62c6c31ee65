Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Specifies the key of a <see cref="ResultValue"/>.
    ''' </summary>
    Public Class ResultValueKey
        Inherits ResultValueKeyBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultValueKey"/>.
        ''' </summary>
        ''' <param name="setKey">Specifies the unique key of a {summary:node}.</param>
        ''' <param name="tableKey">Specifies the unique key of a {summary:table}.</param>
        ''' <param name="columnKey">Specifies the unique key of the column of a {summary:table}.</param>
        ''' <param name="valueIndex">Specifies the index of the row related to a {summary:table}.</param>
        Public Sub New(ByVal setKey As ResultSetKey, ByVal tableKey As Int32, ByVal columnKey As Int32, ByVal valueIndex As Int32)
            ' The four keys go to the base in this order; tableKey, columnKey and valueIndex are
            ' all Int32, so swapping two of them still compiles.
            MyBase.New(setKey, tableKey, columnKey, valueIndex)
            Return
        End Sub

#End Region

    End Class

End Namespace
