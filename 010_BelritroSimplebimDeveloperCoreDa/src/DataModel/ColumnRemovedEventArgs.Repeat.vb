' Event data for a column removal that carries only the TableKey and ColumnKey, not the column
' object, so handlers locate what was removed by those keys.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Public Class ColumnRemovedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Stores both keys exactly as passed, with no validation.
        ''' </summary>
        Friend Sub New(ByVal tblKey As TableKey, ByVal colKey As ColumnKey)
            Me.m_TableKey = tblKey
            Me.m_ColumnKey = colKey
        End Sub

        Private m_TableKey As TableKey
        Public ReadOnly Property TableKey() As TableKey
            Get
                Return Me.m_TableKey
            End Get
        End Property

        Private m_ColumnKey As ColumnKey
        Public ReadOnly Property ColumnKey() As ColumnKey
            Get
                Return Me.m_ColumnKey
            End Get
        End Property
    End Class
End Namespace
