' Adds cells to a row's collection for logical, measure and reference values, each as a single
' value or as a list. Each checked Add resolves a ColumnKey to a column through PreCheckAddCell
' and throws ArgumentException when the column's type or aggregation does not fit the value. It
' then builds a Cell bound to Parent and that column, applies a non-empty type name, and hands the
' cell to SetCell with True. Each AddUnsafe takes the column directly, runs none of those checks
' and passes False to SetCell. The two-argument overloads forward with an empty or Nothing type
' name, which String.IsNullOrEmpty treats alike.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
	Partial Public MustInherit Class RowCellCollection
		Implements IEnumerable(Of Cell)

#Region "Logical Handling"
#Region "Adding"

		''' <summary>
		''' Adds a new cell with the corresponding column 
		''' </summary>
		''' <param name="key">key of <b>LogicalColumn</b></param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalType, Optional ByVal typeName As String = "") As Cell
			Dim CellValue As LogicalValue
			Dim column As ColumnBase
			Dim result As Cell

			' PreCheckAddCell turns the key's Value into the column that both the checks below and
			' the new cell use.
			column = Me.PreCheckAddCell(key.Value)
			' Select Case True runs only the first case whose condition holds, so the column type
			' is tested before the aggregation. Example: a Mixed column with List aggregation
			' passes the first case and throws at the second, while a MeasureValue column throws
			' at the first whatever its aggregation.
			Select Case True
				Case Not column.ColumnType = ColumnType.Logical And Not column.ColumnType = ColumnType.Mixed
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R22006, column.ColumnType))
				Case Not column.AggregationType = AggregationType.Single
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R20348, column.AggregationType.ToString()))
			End Select

			' The raw LogicalType is wrapped in a LogicalValue here, whereas every other overload
			' passes its value object to Cell as given.
			CellValue = New LogicalValue(value)
			' The cell is tied to this collection's Parent and to the resolved column before it is
			' stored.
			result = New Cell(CellValue, Parent, column)

			' A non-empty typeName is set on the cell; the cell is then added with SetCell, which
			' receives True on this checked path.
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, True)

			Return result
		End Function

		''' <summary>
		''' Adds a new Cell with the corresponding column.
		''' </summary>
		''' <param name="column">instance of <b>LogicalColumn</b></param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As LogicalType) As Cell
			' An empty typeName means no explicit name.
			Return AddUnsafe(column, value, String.Empty)
		End Function

		''' <summary>
		''' Neither the column's type nor its aggregation is tested, so any column is accepted,
		''' including a list column for a single value. SetCell receives
		''' False here, where the checked Add passes True.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As LogicalType, ByVal typeName As String) As Cell
			Dim CellValue As LogicalValue
			Dim result As Cell

			CellValue = New LogicalValue(value)
			' The column is used as passed; the PreCheckAddCell step of Add is not run for it.
			result = New Cell(CellValue, Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, False)

			Return result
		End Function

		Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalValueList) As Cell
			' Nothing as typeName means the typeName form skips SetTypeName, so the cell gets no
			' type name.
			Return Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Adds a new cell with the corresponding column 
		''' </summary>
		''' <param name="key">key of <b>LogicalColumn</b></param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalValueList, ByVal typeName As String) As Cell
			Dim column As ColumnBase
			Dim result As Cell

			' A Nothing list is refused before the key is resolved, so no column lookup happens
			' for a missing value.
			If value Is Nothing Then
				Throw New ArgumentException(My.Resources.CryptedStrings.R20700)
			End If

			column = Me.PreCheckAddCell(key.Value)
			Select Case True
				' Logical and Mixed columns pass this test, the same set the single-value logical
				' Add accepts.
				Case Not column.ColumnType = ColumnType.Logical And Not column.ColumnType = ColumnType.Mixed
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R22188, column.ColumnType))
				' List aggregation is required here, the mirror of the single-value Add, which
				' demands Single; a LogicalValueList therefore cannot enter a Single column
				' through this path.
				Case Not column.AggregationType = AggregationType.List
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R21064, column.AggregationType.ToString()))
			End Select
			' The caller's list object goes to Cell as it is, unlike the reference list overload,
			' which stores a clone.
			result = New Cell(value, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, True)

			Return result
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal  value As LogicalValueList) As Cell
			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As LogicalValueList, ByVal typeName As String) As Cell
			Dim result As Cell

			' The value is not tested for Nothing here, unlike the checked Add; it goes straight
			' to the Cell constructor.
			result = New Cell(value, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, False)

			Return result
		End Function
#End Region

#End Region

#Region "Measure Value Handling"
#Region "Adding"
		Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValue) As Cell
			Return Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Adds a new cell with the corresponding column 
		''' </summary>
		''' <param name="key">key of <b>MeasureColumn</b></param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
    Public Function Add(ByVal key As ColumnKey, value As MeasureValue, typeName As String) As Cell
      Dim result As Cell
      Dim column As ColumnBase

      ' The null test comes first, so a Nothing measure value throws before any column is looked
      ' up.
      If value Is Nothing Then
        Throw New ArgumentException(My.Resources.CryptedStrings.R20700)
      End If

      column = Me.PreCheckAddCell(key.Value)
      Select Case True
        ' Mixed columns are accepted here as in the logical overloads, so one Mixed column can
        ' take either logical or measure cells through Add.
        Case Not column.ColumnType = ColumnType.MeasureValue And Not column.ColumnType = ColumnType.Mixed
          Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R22400, column.ColumnType))
        Case Not column.AggregationType = AggregationType.Single
          ' This uses the same message resource as the single-value logical check, formatted with
          ' the aggregation name.
          Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R20348, column.AggregationType.ToString()))
      End Select

      result = New Cell(value, Parent, column)

      If Not String.IsNullOrEmpty(typeName) Then
      	result.SetTypeName(typeName)
      End If
      SetCell(result, True)

      Return result
    End Function

    Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As MeasureValue) As Cell
      Return AddUnsafe(column, value, Nothing)
    End Function

    ''' <summary>
    ''' Adds a new Cell with the corresponding column.
    ''' </summary>
    ''' <param name="column">instance of <b>MeasureColumn</b></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddUnsafe(column As ColumnBase, value As MeasureValue, typeName As String) As Cell
      Dim result As Cell

      ' No column type or aggregation test is made, so a measure value can be bound to any column
      ' passed in.
      result = New Cell(value, Parent, column)

      If Not String.IsNullOrEmpty(typeName) Then
      	result.SetTypeName(typeName)
      End If
      SetCell(result, False)

      Return result
    End Function

    Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValueList) As Cell
      Return Add(key, value, Nothing)
    End Function

    ''' <summary>
    ''' Adds a new cell with the corresponding column 
    ''' </summary>
    ''' <param name="key">key of <b>MeasureColumn</b></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValueList, ByVal typeName As String) As Cell
			Dim column As ColumnBase
			Dim result As Cell

			' A Nothing list throws before PreCheckAddCell is reached.
			If value Is Nothing Then
				Throw New ArgumentException(My.Resources.CryptedStrings.R20700)
			End If

			column = Me.PreCheckAddCell(key.Value)
			Select Case True
				Case Not column.ColumnType = ColumnType.MeasureValue And Not column.ColumnType = ColumnType.Mixed
					' MeasureValue and Mixed columns pass; any other type throws with the column
					' type in the message.
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R22594, column.ColumnType))
				' Only List aggregation fits a MeasureValueList; a Single column is rejected here
				' even when its type matched.
				Case Not column.AggregationType = AggregationType.List
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R21064, column.AggregationType.ToString()))
			End Select

			result = New Cell(value, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, True)

			Return result
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal  value As MeasureValueList) As Cell
			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal  value As MeasureValueList, ByVal typeName As String) As Cell
			Dim result As Cell

			' The measure list is stored as given, with no check of the column it is bound to.
			result = New Cell(value, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, False)

			Return result
		End Function
#End Region

#End Region


#Region "Reference Handling"
#Region "Adding Cell"
		Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValue) As Cell
			Return Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Adds a new cell with the corresponding column 
		''' </summary>
		''' <param name="key">key of Reference</param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValue, ByVal typeName As String) As Cell
			Dim result As Cell
			Dim column As ColumnBase

			' A Nothing reference throws before PreCheckAddCell is reached.
			If value Is Nothing Then
				Throw New ArgumentException(My.Resources.CryptedStrings.R20700)
			End If

			column = Me.PreCheckAddCell(key.Value)
			Select Case True
				' Only Reference columns pass: unlike the logical and measure overloads, a Mixed
				' column is rejected here.
				Case Not column.ColumnType = ColumnType.Reference
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R22830, column.ColumnType))
				Case Not column.AggregationType = AggregationType.Single
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R20348, column.AggregationType.ToString()))
			End Select

			' The reference value is passed to Cell as given; only the list overload clones and
			' assigns backlinks.
			result = New Cell(value, Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, True)

			Return result
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal  value As ReferenceValue) As Cell
			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As ReferenceValue, ByVal typeName As String) As Cell
			Dim result As Cell

			' The column is neither checked nor looked up, and no backlinks are assigned to the
			' value.
			result = New Cell(value, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			SetCell(result, False)

			Return result
		End Function

#End Region

#Region "Adding CellCollection"
		Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValueList) As Cell
			Return Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Adds a new cell with the corresponding column 
		''' </summary>
		''' <param name="key">key of Reference</param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValueList, ByVal typeName As String) As Cell
			Dim result As Cell
			Dim column As ColumnBase
			' valueList holds the list that the cell stores, not the list the caller passed.
			Dim valueList As ReferenceValueList

			If value Is Nothing Then
				Throw New ArgumentException(My.Resources.CryptedStrings.R20700)
			End If

			column = Me.PreCheckAddCell(key.Value)
			Select Case True
				Case Not column.ColumnType = ColumnType.Reference
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R23012, column.ColumnType))
				Case Not column.AggregationType = AggregationType.List
					Throw New ArgumentException(String.Format(My.Resources.CryptedStrings.R21064, column.AggregationType.ToString()))
			End Select

			' When the column's ListType differs from Nothing, it decides the list type of the
			' clone; otherwise the clone keeps the caller's list type. Example: if column.ListType
			' is set, value.ListType is ignored.
			If column.ListType <> Nothing Then
				valueList = value.Clone(column.ListType)
			Else
				valueList = value.Clone(value.ListType)
			End If
			' Backlinks to Parent and column are assigned on the clone before the Cell is built,
			' so the stored list carries them, while the caller's list gets no AssignBacklinks
			' call.
			valueList.AssignBacklinks(Parent, column)
			result = New Cell(valueList, Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				result.SetTypeName(typeName)
			End If
			' SetCell receives True, as in every checked Add, after both the column tests and the
			' backlink step have run.
			SetCell(result, True)

			Return result
		End Function
		''' <summary>
		''' Forwards with Nothing as the type name.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal  value As ReferenceValueList) As Cell
			Return AddUnsafe(column, value, Nothing)
		End Function
#End Region
#End Region

	End Class
End Namespace
