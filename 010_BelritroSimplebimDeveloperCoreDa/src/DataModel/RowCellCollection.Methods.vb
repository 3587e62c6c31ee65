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

#Region "References"

        ''' <summary>
        ''' Resolves a table and row key pair into a ReferenceValue. With verify off, the keys are
        ''' not checked for existence. With verify on, a missing table or row throws unless
        ''' continueOnError is set; then a debug message is written and False is returned. reference
        ''' is assigned only on success, so on False it keeps the value the caller passed in.
        ''' </summary>
        Private Function TryResolveReference(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal useCube As Boolean, ByVal verify As Boolean, ByVal continueOnError As Boolean, ByRef reference As ReferenceValue) As Boolean
            Dim ownerCube As Cube
            Dim resolvedTableKey As Integer
            Dim resolvedRowKey As Integer
            Dim referencedTable As Table = Nothing
            Dim referencedRow As Row = Nothing

            If useCube Then
                ownerCube = CType(GetCube(GetRowTable(Parent)), Cube)
                If verify Then
                    ' The table key stored in the result is the one the cube returns here, while
                    ' the row lookup below still uses tableKeyValue as passed.
                    If ownerCube.TryGetTableKeyValue(tableKeyValue, resolvedTableKey) Then
                        If ownerCube.TryGetRow(tableKeyValue, rowKeyValue, referencedRow) Then
                            resolvedRowKey = GetRowKeyValue(referencedRow)
                        ElseIf continueOnError Then
                            WriteDebugMessage(FormatTwoValues(GetResourceString(24528), tableKeyValue, rowKeyValue))
                            resolvedRowKey = -1
                        Else
                            Throw New Exception(CStr(FormatTwoValues(GetResourceString(24656), tableKeyValue, rowKeyValue)))
                        End If
                    ElseIf continueOnError Then
                        WriteDebugMessage(FormatText(GetResourceString(24298), tableKeyValue))
                        ' resolvedRowKey stays 0 here; the table key alone makes the check below
                        ' return False.
                        resolvedTableKey = -1
                    Else
                        Throw New Exception(CStr(FormatText(GetResourceString(24422), tableKeyValue)))
                    End If
                Else
                    resolvedTableKey = ResolveTableKeyValue(ownerCube, tableKeyValue)
                    referencedRow = CType(ResolveRow(ownerCube, tableKeyValue, rowKeyValue), Row)
                    resolvedRowKey = GetKeyValue(GetRowKey(referencedRow))
                End If
            Else
                If verify Then
                    referencedTable = Nothing
                    If CType(GetModelTables(GetParentModel(Parent)), ModelTableCollection).TryGetTable(tableKeyValue, referencedTable) Then
                        resolvedTableKey = tableKeyValue
                        If ContainsRow(GetTableRows(referencedTable), New RowKey(rowKeyValue)) Then
                            resolvedRowKey = rowKeyValue
                        ElseIf continueOnError Then
                            WriteDebugMessage(FormatTwoValues(GetResourceString(24766), GetTableName(referencedTable), rowKeyValue))
                            resolvedRowKey = -1
                        Else
                            Throw New Exception(CStr(FormatTwoValues(GetResourceString(24900), GetTableName(referencedTable), rowKeyValue)))
                        End If
                    ElseIf continueOnError Then
                        WriteDebugMessage(FormatText(GetResourceString(24298), tableKeyValue))
                        resolvedTableKey = -1
                    Else
                        Throw New Exception(CStr(FormatText(GetResourceString(24422), tableKeyValue)))
                    End If
                Else
                    resolvedTableKey = tableKeyValue
                    resolvedRowKey = rowKeyValue
                End If
            End If

            ' -1 marks a failed lookup, so a key of -1 passed with verify off also returns False.
            If resolvedTableKey = -1 Or resolvedRowKey = -1 Then
                Return False
            End If

            reference = New ReferenceValue(resolvedTableKey, resolvedRowKey)
            Return True
        End Function

#End Region

#Region "Disposal"

        Friend Overridable Sub SetDisposed()
            ' Repeated calls return here, so the cells are cleared only once.
            If IsDisposed Then
                Exit Sub
            End If
            ClearCells(Me)
            parentRow = Nothing
            model = Nothing
            disposed = True
        End Sub


        ''' <summary>
        ''' Returns whether this object is disposed.
        ''' </summary>
        ''' <value><c>true</c> if this instance is disposed; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return disposed
            End Get
        End Property

        ''' <summary>
        ''' Checks whether this object is disposed. Throws an exception if it is.
        ''' </summary>
        Protected Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(GetInstanceType(Me).FullName)
            End If
        End Sub

#End Region

    End Class
End Namespace
