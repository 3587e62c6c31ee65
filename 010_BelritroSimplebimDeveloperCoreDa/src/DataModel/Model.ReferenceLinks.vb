#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel
    Partial Public NotInheritable Class Model

#Region "Fields (6)"

        Private _groupCategories As ModelRowGroupCategoryCollection
        Private _referenceGeometry3DIndex As Integer
        Private _minRowIndex As Integer
        Private _maxRowIndex As Integer

#End Region ' Fields

#Region "Methods (7)"







        ''' <summary>
        ''' Records that the cell (tableKeyValue, columnKeyValue, rowKeyValue) references the row of
        ''' reference: in the referenced table's referenced-by index when it keeps one, else as the
        ''' referencing column only (Table.RegisterReferencedBy; its cells are found by scanning those
        ''' columns). refTable caches the referenced table across calls (cells and lists pass the same
        ''' variable).
        ''' </summary>
        Friend Sub LinkReference(ByVal reference As ReferenceValue, ByVal tableKeyValue As Integer, ByVal columnKeyValue As Integer, ByVal rowKeyValue As Integer, ByRef refTable As Table)
            If refTable Is Nothing OrElse refTable.IsDisposed OrElse refTable.KeyValue <> reference.TableKeyValue Then
                refTable = Me.Tables(reference.TableKeyValue)
            End If
            If refTable Is Nothing Then Return
            If refTable.AllowReferencedBy Then
                refTable.RowsReferencedBy.InsertRange(reference.RowKeyValue, tableKeyValue, columnKeyValue, rowKeyValue)
            Else
                refTable.RegisterReferencedBy(tableKeyValue, columnKeyValue)
            End If
        End Sub

        ''' <summary>
        ''' Drops the cell's reference to the row of reference from the referenced row's index. The
        ''' column registration of an unindexed table stays: other cells of the column may still
        ''' reference the table.
        ''' </summary>
        Friend Sub UnlinkReference(ByVal reference As ReferenceValue, ByVal tableKeyValue As Integer, ByVal columnKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal allOccurrences As Boolean, ByRef refTable As Table)
            Dim referencedRow As Row = Nothing
            If refTable Is Nothing OrElse refTable.IsDisposed OrElse refTable.KeyValue <> reference.TableKeyValue Then
                refTable = Me.Tables(reference.TableKeyValue)
            End If
            If refTable IsNot Nothing AndAlso refTable.AllowReferencedBy AndAlso refTable.TryGetRow(reference.RowKeyValue, referencedRow) Then
                referencedRow.RemoveReferencedBy(tableKeyValue, columnKeyValue, rowKeyValue)
            End If
        End Sub


        ''' <summary>
        ''' -1 marks that no row index has been recorded yet. The first call sets both bounds. For
        ''' example, indices 5, 2, 9 give min 2 and max 9.
        ''' </summary>
        Friend Sub UpdateRowKeyRange(rowIndex As Integer)
            If _minRowIndex = -1 Then
                _minRowIndex = rowIndex
                _maxRowIndex = rowIndex
            ElseIf rowIndex > _maxRowIndex Then
                _maxRowIndex = rowIndex
            ElseIf rowIndex < _minRowIndex Then
                _minRowIndex = rowIndex
            End If
        End Sub

#End Region ' Methods

#Region "Properties (6)"







        Public ReadOnly Property HasReferenceGeometry3D As Boolean
            Get
                ThrowIfDisposed()
                Dim referenceGeometry3DKey = Me.ReferenceGeometry3DKey
                ' The collection is only consulted when the stored key is valid.
                If referenceGeometry3DKey.IsValid Then
                    Return _cube.ReferenceGeometries.Contains(_referenceGeometry3DIndex)
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Holds the key of reference geometry in model.
        ''' </summary>
        Public ReadOnly Property ReferenceGeometry3DKey() As ReferenceGeometryKey
            Get
                ThrowIfDisposed()
                Return New ReferenceGeometryKey(_referenceGeometry3DIndex)
            End Get
        End Property

        ''' <summary>
        ''' Reading this property has a side effect: if the model has no 3D geometry, one is created
        ''' in the model's length unit with vertex normals.
        ''' </summary>
        Public Property ReferenceGeometry3D() As ReferenceGeometry3D
            Get
                ThrowIfDisposed()
                If Not (HasReferenceGeometry3D) Then
                    Return AddNewReferenceGeometry3D(Me.Units.LengthUnit, True)
                Else
                    Return CType(_cube.ReferenceGeometries.Item(_referenceGeometry3DIndex), ReferenceGeometry3D)
                End If
            End Get
            Set(ByVal value As ReferenceGeometry3D)
                ' The current geometry is detached from this model before the index moves to
                ' value. If it is not attached, the setter returns and value is not taken.
                If HasReferenceGeometry3D Then
                    Dim existing = _cube.ReferenceGeometries.Item(_referenceGeometry3DIndex)
                    If Not existing.GetModels().Contains(Me) Then
                        Return
                    End If
                    existing.DeleteModel(Me)
                End If
                _referenceGeometry3DIndex = value.Key.Value
                CType(_cube.ReferenceGeometries.Item(_referenceGeometry3DIndex), ReferenceGeometry3D).AddModel(Me)
            End Set
        End Property

#End Region ' Properties

    End Class
End Namespace
