#Region "Imports"

Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.Pointer
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)


#Region "Disposal"

        Friend Overridable Sub SetDisposed()
            ' Repeated calls return here, so the cells are cleared only once.
            If IsDisposed Then
                Exit Sub
            End If
            Me.Clear()
            _parent = Nothing
            _model = Nothing
            _disposed = True
        End Sub


        ''' <summary>
        ''' Returns whether this object is disposed.
        ''' </summary>
        ''' <value><c>true</c> if this instance is disposed; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Checks whether this object is disposed. Throws an exception if it is.
        ''' </summary>
        Protected Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region

    End Class
End Namespace
