' Event data describing a column whose type changed, holding the column together with the
' ColumnType it had before and the one it has after, all fixed at construction.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel
    Public Class ColumnConvertedEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Arguments run column, then source type, then target type; no check is made that the two
        ''' types differ, so both are stored exactly as passed.
        ''' </summary>
        Friend Sub New(ByVal column As ColumnBase, ByVal convertedFrom As ColumnType, ByVal convertedTo As ColumnType)
            Me.m_Column = column
            Me.m_ConvertedFrom = convertedFrom
            Me.m_ConvertedTo = convertedTo
        End Sub

        Private m_Column As ColumnBase
        Public ReadOnly Property Column() As ColumnBase
            Get
                Return Me.m_Column
            End Get
        End Property

        Private m_ConvertedFrom As ColumnType
        Public ReadOnly Property ConvertedFrom() As ColumnType
            Get
                Return Me.m_ConvertedFrom
            End Get
        End Property

        Private m_ConvertedTo As ColumnType
        Public ReadOnly Property ConvertedTo() As ColumnType
            Get
                Return Me.m_ConvertedTo
            End Get
        End Property

    End Class

End Namespace
