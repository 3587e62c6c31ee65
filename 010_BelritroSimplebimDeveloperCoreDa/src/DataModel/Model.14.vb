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
