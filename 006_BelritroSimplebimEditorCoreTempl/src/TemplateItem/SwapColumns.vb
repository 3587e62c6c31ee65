Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem

    ''' <summary>
    ''' Action class for swapping column values.
    ''' </summary>
    ''' <remarks>
    ''' Targeted columns will be swapped by the provided columns values. 
    ''' </remarks>
    Public Class SwapColumns
        Inherits ModelDataItemBase

        ''' <summary>
        ''' Target collection name.
        ''' </summary>
        Public ReadOnly Property TableKeyOrName As String
        ''' <summary>
        ''' Column key or name to be swapped with <see cref="ColumnKeyOrName2"/>.
        ''' </summary>
        Public ReadOnly Property ColumnKeyOrName1 As String
        ''' <summary>
        ''' Column key or name to be swapped with <see cref="ColumnKeyOrName1"/>.
        ''' </summary>
        Public ReadOnly Property ColumnKeyOrName2 As String
        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' The table and both column names are required. The two column names are not
                ' compared, so the same name twice still passes.
                If String.IsNullOrEmpty(TableKeyOrName) Then
                    Return False
                End If

                If String.IsNullOrEmpty(ColumnKeyOrName1) OrElse String.IsNullOrEmpty(ColumnKeyOrName2) Then
                    Return False
                End If

                Return True
            End Get
        End Property

        Public Sub New(tableKeyOrName As String, columnKeyOrName1 As String, columnKeyOrName2 As String)
            _TableKeyOrName = tableKeyOrName
            _ColumnKeyOrName1 = columnKeyOrName1
            _ColumnKeyOrName2 = columnKeyOrName2
        End Sub
    End Class


End Namespace
