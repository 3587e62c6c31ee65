Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
    ''' <summary>
    ''' Describes a column whose type was converted, keeping both the previous and the resulting
    ''' type.
    ''' </summary>
    Public Class ColumnViewConvertedEventArgs
        Inherits EventArgs

        ''' <summary>
        '''     The column that is converted.
        ''' </summary>
        Public ReadOnly Property Column As ColumnView

        ''' <summary>
        '''     The type the column was converted from.
        ''' </summary>
        Public ReadOnly Property ConvertedFrom As Columns.ColumnType

        ''' <summary>
        '''     The type the column was converted to.
        ''' </summary>
        Public ReadOnly Property ConvertedTo As Columns.ColumnType

        ''' <summary>
        ''' Only code in this assembly creates these, and the three values cannot change afterwards.
        ''' </summary>
        Friend Sub New(column As ColumnView, convertedFrom As Columns.ColumnType, convertedTo As Columns.ColumnType)
            Me.Column = column
            Me.ConvertedFrom = convertedFrom
            Me.ConvertedTo = convertedTo
        End Sub

    End Class
End Namespace
