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
        ''' Validates a row reference: the table must exist and not be deleted, the row must exist and not be deleted.
        ''' </summary>
        ''' <returns>true if the referenced row is valid</returns>
        Private Function ValidateRowReference(table As Table, rowIndex As Integer, tableName As String, rowName As String) As Boolean
            Dim description As String

            ' The checks run in order: table missing, table deleted, row missing, row deleted.
            ' Each one reports and returns False, so later checks never see a null table or row.
            If table Is Nothing Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference("" & description)
                Return False
            End If

            If table.IsDeleted Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference("" & description)
                Return False
            End If

            Dim inputRow = table.Rows(rowIndex)
            If inputRow Is Nothing Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference(String.Format("", description, table.Name))
                Return False
            End If

            If inputRow.IsDeleted Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference(String.Format("", description, table.Name))
                Return False
            End If

            Return True
        End Function

        Private Function FormatRowReference(tableName As String, rowName As String) As String
            Dim result As String
            ' A null or empty table name, as passed from the loaded-model path, gives a
            ' description without table and row names.
            If String.IsNullOrEmpty(tableName) Then
                result = ""
            Else
                result = String.Format("", tableName, rowName)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Updates all row references in the model.
        ''' </summary>
        Public Sub ValidateAllRowReferences()
            ValidateAllRowReferences(False)
        End Sub


        ''' <summary>
        ''' lastRemRefTable is a one-entry cache shared across consecutive calls: when the next
        ''' reference points to the same live table, the table lookup is skipped.
        ''' </summary>
        Friend Sub UpdateReferenceInLoadedModel(ByVal refVal As ReferenceValue, tableIdx As Integer, rowIdx As Integer, colIdx As Integer, ByRef lastRemRefTable As Table)
            ' Unresolved references have nothing to update.
            If refVal.IsUnresolved Then
                Exit Sub
            End If

            ' Reuse the table of the previous reference when it is still valid and the same one.
            Dim refTab As Table
            If lastRemRefTable Is Nothing Then
                refTab = Me.Tables(refVal.TableIndex)
            ElseIf lastRemRefTable.IsDeleted Then
                refTab = Me.Tables(refVal.TableIndex)
            ElseIf lastRemRefTable.TableIndex <> refVal.TableIndex Then
                refTab = Me.Tables(refVal.TableIndex)
            Else
                refTab = lastRemRefTable
            End If

            Dim isValid As Boolean
            ' With UseUnsafeRowReferences set, the row is not checked, and referencing cells are
            ' recorded for rows that may be missing or deleted.
            If UseUnsafeRowReferences Then
                isValid = True
            Else
                isValid = ValidateRowReference(refTab, refVal.RowIndex, Nothing, Nothing)
            End If

            If isValid Then
                If refTab IsNot Nothing Then
                    If Not refTab.IsDeleted Then
                        ' Tables with a table name column record the referencing cell per
                        ' referenced row, including the column. Other tables only record the
                        ' referencing table and row.
                        If refTab.HasTableNameColumn Then
                            refTab.ReferencingCells.Add(refVal.RowIndex, tableIdx, rowIdx, colIdx)
                        Else
                            refTab.AddReferencingCell(tableIdx, rowIdx)
                        End If
                    End If
                End If
            End If

            ' The cache is updated even when the reference was invalid, so the next call compares
            ' against this table.
            lastRemRefTable = refTab
        End Sub

        ''' <summary>
        ''' Unlike the loaded-model path, nothing here is reported as invalid. References are
        ''' skipped without notice if the table is read-only or has no table name column, or if the
        ''' row is missing, deleted or hidden.
        ''' </summary>
        Friend Sub UpdateReferenceInNewModel(ByVal refValue As ReferenceValue, tableIdx As Integer, rowIdx As Integer, colIdx As Integer, isListReference As Boolean, ByRef lastRemRefTable As Table)
            ' Unresolved references have nothing to update.
            If refValue.IsUnresolved Then
                Exit Sub
            End If

            ' Reuse the table of the previous reference when it is still valid and the same one.
            Dim output As Table
            If lastRemRefTable Is Nothing Then
                output = Me.Tables(refValue.TableIndex)
            ElseIf lastRemRefTable.IsDeleted Then
                output = Me.Tables(refValue.TableIndex)
            ElseIf lastRemRefTable.TableIndex <> refValue.TableIndex Then
                output = Me.Tables(refValue.TableIndex)
            Else
                output = lastRemRefTable
            End If

            If output IsNot Nothing AndAlso Not output.IsDeleted AndAlso Not output.IsReadOnly AndAlso output.HasTableNameColumn Then
                Dim referencedRow = output.Rows(refValue.RowIndex)
                If referencedRow IsNot Nothing AndAlso Not referencedRow.IsDeleted AndAlso Not referencedRow.IsHidden Then
                    referencedRow.AddReferencingCell(tableIdx, rowIdx, colIdx, isListReference)
                End If
            End If

            lastRemRefTable = output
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





        Friend Sub AddRowToRowGroups(currentRow As Row)
            Groups.AddRowToRowGroups(currentRow)
        End Sub


        Public ReadOnly Property HasReferenceGeometry3D As Boolean
            Get
                CheckValues()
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
                CheckValues()
                Return New ReferenceGeometryKey(_referenceGeometry3DIndex)
            End Get
        End Property

        ''' <summary>
        ''' Reading this property has a side effect: if the model has no 3D geometry, one is created
        ''' in the model's length unit with vertex normals.
        ''' </summary>
        Public Property ReferenceGeometry3D() As ReferenceGeometry3D
            Get
                CheckValues()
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
                    If Not existing.IsAttached Then
                        Return
                    End If
                    existing.Detach(Me)
                End If
                _referenceGeometry3DIndex = value.Index
                CType(_cube.ReferenceGeometries.Item(_referenceGeometry3DIndex), ReferenceGeometry3D).CubeModel = Me
            End Set
        End Property

#End Region ' Properties

    End Class
End Namespace
