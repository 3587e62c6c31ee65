' Works out, for a single-valued column, what each row's value would become after converting it to
' another column type or to a measure value in a given unit, and groups the rows by that result.
' Each constructor records the target type and units, then calls PrepareTableConvert. That method
' decides whether the column can be converted and, if it can, runs ConvertSingle. ConvertSingle
' fills the dictionary and the failure flag. Callers read the outcome only through the read-only
' properties.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Expressions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel
Public Class PrepareConvertColumnResult
    Private m_column As ColumnBase
    Private m_convertTo As ColumnType
    Private m_convertToUnit As UnitDefinitionBase
    Private m_convertFromUnit As UnitDefinitionBase
    Private m_convertedValues As Dictionary(Of CellData, RowCollection)
    Private m_hasFailedValues As Boolean
    Private m_isSupportedConversion As Boolean

    ''' <summary>
    ''' This overload is for non-measure targets only. MeasureValue is rejected because
    ''' ConvertSingle would then pass the Nothing units set below to ModelHelper.
    ''' </summary>
    Friend Sub New(item As ColumnBase, convertTo As ColumnType)
        If convertTo = ColumnType.MeasureValue Then
            Throw New ArgumentException("Argument convertTo of value ColumnType.MeasureValue is not accepted in this overload. If conversion to measure value is expected, then use the overload with the parameter convertToUnit.", "convertTo")
        End If

        m_column = item
        m_convertTo = convertTo
        m_convertToUnit = Nothing
        m_convertFromUnit = Nothing
        Me.PrepareTableConvert()
    End Sub

    ''' <summary>
    ''' The source unit is set to the same unit as the target, so ModelHelper receives one unit for
    ''' both sides of the measure conversion.
    ''' </summary>
    Friend Sub New(item As ColumnBase, convertToUnit As UnitDefinitionBase)
        m_column = item
        m_convertFromUnit = convertToUnit
        m_convertToUnit = convertToUnit
        m_convertTo = ColumnType.MeasureValue
        Me.PrepareTableConvert()
    End Sub

    Friend Sub New(item As ColumnBase, convertToUnit As UnitDefinitionBase, convertFromUnit As UnitDefinitionBase)
        m_column = item
        m_convertFromUnit = convertFromUnit
        m_convertToUnit = convertToUnit
        m_convertTo = ColumnType.MeasureValue
        Me.PrepareTableConvert()
    End Sub

    Public ReadOnly Property IsSupportedConversion As Boolean
        Get
            Return m_isSupportedConversion
        End Get
    End Property

    Public ReadOnly Property Column As ColumnBase
        Get
            Return m_column
        End Get
    End Property

    Public ReadOnly Property ConvertTo As ColumnType
        Get
            Return m_convertTo
        End Get
    End Property

    Public ReadOnly Property ConvertToUnit As UnitDefinitionBase
        Get
            Return m_convertToUnit
        End Get
    End Property

    Public ReadOnly Property HasFailedValues As Boolean
        Get
            Return m_hasFailedValues
        End Get
    End Property

    Public ReadOnly Property ConvertedValues As Dictionary(Of CellData, RowCollection)
        Get
            Return m_convertedValues
        End Get
    End Property

    ''' <summary>
    ''' Conversion is supported only for Single aggregation and for column types other than
    ''' Reference, ReferencedBy, Mixed and Binary. On any other column it exits before
    ''' ConvertSingle, so ConvertedValues stays Nothing and HasFailedValues stays False.
    ''' </summary>
    Private Sub PrepareTableConvert()
        m_isSupportedConversion = False
        If m_column.AggregationType <> AggregationType.Single Then Exit Sub

        If (m_column.ColumnType = ColumnType.Reference Or m_column.ColumnType = ColumnType.ReferencedBy) Then
            Exit Sub

        ElseIf m_column.ColumnType = ColumnType.Mixed Or m_column.ColumnType = ColumnType.Binary Then
            Exit Sub
        Else
            m_isSupportedConversion = True
        End If

        Me.ConvertSingle()

    End Sub


    ''' <summary>
    ''' Visits every row of the column's table and maps each converted cell to the rows that produce
    ''' it. Rows land in the same RowCollection only when their CellData keys compare equal in the
    ''' dictionary.
    ''' </summary>
    Private Sub ConvertSingle()
        Dim cell As Cell
        Dim convertedValue As CellValueBase = Nothing
        Dim convertedCell As CellData
        Dim rowsByConvertedCell As RowCollection = Nothing

        ' Both results are reset here, so the dictionary and the flag describe only this pass over
        ' the rows.
        m_hasFailedValues = False
        m_convertedValues = New Dictionary(Of CellData, RowCollection)
        For Each row In m_column.Table.Rows
            cell = row.Cells(m_column)

            If cell.HasNonEmptyValue Then
                ' A MeasureValue target goes through the unit overload, while every other type
                ' goes through the type overload. A failed conversion in either branch becomes a
                ' Failed cell and marks the whole result as having failures.
                If m_convertTo = ColumnType.MeasureValue Then
                    If ModelHelper.TryConvertSingleCellValue(cell, m_convertFromUnit, m_convertToUnit, convertedValue) Then
                        convertedCell = New CellData(convertedValue, cell.TypeName)
                    Else
                        convertedCell = New CellData(CellStatus.Failed, cell.TypeName)
                        m_hasFailedValues = True
                    End If
                Else
                    If ModelHelper.TryConvertSingleCellValue(cell, m_convertTo, convertedValue) Then
                        convertedCell = New CellData(convertedValue, cell.TypeName)
                    Else
                        convertedCell = New CellData(CellStatus.Failed, cell.TypeName)
                        m_hasFailedValues = True
                    End If
                End If
            Else
                ' Empty cells keep their own status instead of being converted, so they never set
                ' HasFailedValues.
                convertedCell = New CellData(cell.Status, cell.TypeName)
            End If

            ' This finds or creates the group for the key, so each distinct converted cell is
            ' added only once.
            If Not m_convertedValues.TryGetValue(convertedCell, rowsByConvertedCell) Then
                rowsByConvertedCell = New RowCollection()
                m_convertedValues.Add(convertedCell, rowsByConvertedCell)
            End If
            rowsByConvertedCell.Add(row)
        Next
    End Sub


End Class
End Namespace
