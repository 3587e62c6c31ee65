' Checks whether a column's values can be converted to another column type or unit and, if they
' can, converts every row's cell at construction time and groups the rows by the value each one
' gets. Each constructor sets the target type and units and then calls DoPrepareConvertToUnit.
' That method fills the supported flag, the failure flag and the value-to-rows dictionary, which
' the read-only properties then expose. A caller can check IsSupportedConversion and
' HasFailedValues before using ConvertedValues, where each converted value maps to the rows that
' will hold it.
Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel

    Public Class PrepareConvertColumnResult
        Private mColumn As ColumnBase
        Private mConvertTo As ColumnType
        Private mConvertToUnit As UnitDefinitionBase
        Private mConvertFromUnit As UnitDefinitionBase
        ''' <summary>
        ''' Keyed by the converted CellData. It stays Nothing when the conversion is unsupported,
        ''' because it is only created inside the supported branch of DoPrepareConvertToUnit.
        ''' </summary>
        Private mConvertedValues As Dictionary(Of CellData, RowCollection)
        ''' <summary>
        ''' Becomes True as soon as any non-empty cell fails to convert, and nothing resets it.
        ''' </summary>
        Private mHasFailedValues As Boolean
        Private mIsSupportedConversion As Boolean

        ''' <summary>
        ''' Targets a non-measure column type. MeasureValue is rejected here, so measure conversions
        ''' must use the overloads that take a unit.
        ''' </summary>
        Friend Sub New(item As ColumnBase, targetType As ColumnType)
            If targetType = ColumnType.MeasureValue Then
                Throw New ArgumentException("", "")
            End If
            Me.mColumn = item
            Me.mConvertTo = targetType
            Me.mConvertToUnit = Nothing
            Me.mConvertFromUnit = Nothing

            DoPrepareConvertToUnit()
        End Sub
        ''' <summary>
        ''' Converts to a measure value in targetUnit, and passes that same unit as the source unit
        ''' to the conversion.
        ''' </summary>
        Friend Sub New(item As ColumnBase, targetUnit As UnitDefinitionBase)
            Me.mColumn = item
            Me.mConvertTo = ColumnType.MeasureValue
            Me.mConvertToUnit = targetUnit
            Me.mConvertFromUnit = targetUnit

            DoPrepareConvertToUnit()
        End Sub
        ''' <summary>
        ''' Converts to a measure value, reading cells as convertFromUnit and producing values in
        ''' targetUnit.
        ''' </summary>
        Friend Sub New(item As ColumnBase, targetUnit As UnitDefinitionBase, convertFromUnit As UnitDefinitionBase)
            Me.mConvertToUnit = targetUnit
            Me.mConvertTo = ColumnType.MeasureValue
            Me.mConvertFromUnit = convertFromUnit
            Me.mColumn = item

            DoPrepareConvertToUnit()
        End Sub

        Private Sub DoPrepareConvertToUnit()
            Dim groupCellValue As Cell = Nothing
            Dim fromValue As CellData = Nothing
            Dim reference As CellValueBase = Nothing
            Dim targetRows As RowCollection = Nothing

            ' Only single-valued columns can qualify, and reference, referenced-by, mixed and
            ' binary columns are still excluded; any other aggregation type makes the whole
            ' conversion unsupported.
            If Me.Column.AggregationType = AggregationType.Single Then
                If Me.Column.ColumnType = ColumnType.Reference Or
                    Me.Column.ColumnType = ColumnType.ReferencedBy Then
                    Me.mIsSupportedConversion = False
                ElseIf Me.Column.ColumnType = ColumnType.Mixed Or
                    Me.Column.ColumnType = ColumnType.Binary Then
                    Me.mIsSupportedConversion = False
                Else
                    Me.mIsSupportedConversion = True
                End If
            Else
                Me.mIsSupportedConversion = False
            End If

            ' Every row of the column's table is visited, so each row ends up in exactly one group
            ' of the dictionary.
            If Me.IsSupportedConversion Then
                Me.mConvertedValues = New Dictionary(Of CellData, RowCollection)

                For Each targetRow As Row In CType(Me.Column.Table.Rows, TableRowCollection)
                    groupCellValue = CType(targetRow.Cells, RowCellCollection)(Me.Column)
                    If groupCellValue.HasNonEmptyValue Then
                        If Me.ConvertTo = ColumnType.MeasureValue Then
                            ' Measure targets use the unit overload. On success, the value
                            ' returned in reference is wrapped together with the cell's original
                            ' type name.
                            If ModelHelper.TryConvertSingleCellValue(groupCellValue, Me.mConvertFromUnit, Me.ConvertToUnit, reference) Then
                                fromValue = New CellData(CType(reference, CellValueBase), groupCellValue.TypeName)
                            Else
                                ' A row whose value fails to convert is not dropped. It is keyed
                                ' by a Failed-status CellData instead, and the flag records that
                                ' at least one conversion failed.
                                fromValue = New CellData(CellStatus.Failed, groupCellValue.TypeName)
                                Me.mHasFailedValues = True
                            End If
                        Else
                            If ModelHelper.TryConvertSingleCellValue(groupCellValue, Me.ConvertTo, reference) Then
                                fromValue = New CellData(CType(reference, CellValueBase), groupCellValue.TypeName)
                            Else
                                fromValue = New CellData(CellStatus.Failed, groupCellValue.TypeName)
                                Me.mHasFailedValues = True
                            End If
                        End If
                    Else
                        ' Empty cells are not converted. Their existing status and type name
                        ' become the key unchanged.
                        fromValue = New CellData(groupCellValue.Status, groupCellValue.TypeName)
                    End If

                    ' TryGetValue fills targetRows when fromValue already has a group. For
                    ' example, if rows A and B convert to equal CellData keys, A creates the
                    ' RowCollection and B is appended to it.
                    If Me.mConvertedValues.TryGetValue(fromValue, targetRows) Then
                        targetRows.Add(targetRow)
                    Else
                        targetRows = New RowCollection
                        targetRows.Add(targetRow)
                        Me.mConvertedValues.Add(fromValue, targetRows)
                    End If
                Next
            End If
        End Sub

        Public ReadOnly Property IsSupportedConversion As Boolean
            Get
                Return Me.mIsSupportedConversion
            End Get
        End Property
        Public ReadOnly Property Column As ColumnBase
            Get
                Return Me.mColumn
            End Get
        End Property
        Public ReadOnly Property ConvertTo As ColumnType
            Get
                Return Me.mConvertTo
            End Get
        End Property
        Public ReadOnly Property ConvertToUnit As UnitDefinitionBase
            Get
                Return Me.mConvertToUnit
            End Get
        End Property
        Public ReadOnly Property HasFailedValues As Boolean
            Get
                Return Me.mHasFailedValues
            End Get
        End Property
        ''' <summary>
        ''' Returns the dictionary itself, and Nothing whenever IsSupportedConversion is False.
        ''' </summary>
        Public ReadOnly Property ConvertedValues As Dictionary(Of CellData, RowCollection)
            Get
                Return Me.mConvertedValues
            End Get
        End Property
    End Class
End Namespace
