Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers

    Partial Public NotInheritable Class RowHelper

#Region "INTEGER VALUE LIST"

#Region "Try get value"

#Region "Try get value using column base"

        ''' <summary>
        ''' Try get INTEGER value list cell value from row using column base.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetIntegerValueList(column As ColumnBase, ByRef value As IntegerValueList) As Boolean

            ' Initialised to Nothing because it is passed ByRef to the lookup and read only after
            ' a successful lookup.
            Dim cellValue As CellValueBase = Nothing

            ' When the lookup fails, the cast is skipped and False is returned without this method
            ' writing value.
            If TryGetCellValue(column, cellValue) Then
                ' The result covers both steps: True needs the cell to exist and the cast to an
                ' integer value list to succeed.
                Return cast2integerValueList(cellValue, value)
            End If

            Return False

        End Function

#End Region

#Region "Try get value using column key"

        ''' <summary>
        ''' Try get INTEGER value list cell value from row using column key.
        ''' </summary>
        ''' <param name="columnKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetIntegerValueList(columnKey As ColumnKey, ByRef value As IntegerValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' Same two-step pattern as the column overload. Only the lookup key differs, so a
            ' change to the cast rule applies to every overload at once.
            If TryGetCellValue(columnKey, cellValue) Then
                Return cast2integerValueList(cellValue, value)
            End If

            Return False

        End Function

#End Region

#Region "Try get value using column identity"

        ''' <summary>
        ''' Try get INTEGER value list cell value from row using column identity.
        ''' </summary>
        ''' <param name="columnIdentity"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetIntegerValueList(columnIdentity As IdentityBase, ByRef value As IntegerValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' The IdentityBase, IdentityKey and source key overloads differ only in the lookup
            ' they pass to TryGetCellValue. The cast step and the meaning of the result are the
            ' same.
            If TryGetCellValue(columnIdentity, cellValue) Then
                Return cast2integerValueList(cellValue, value)
            End If

            Return False

        End Function

        ''' <summary>
        ''' Try get INTEGER value list cell value from row using column identity key.
        ''' </summary>
        ''' <param name="columnIdentityKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetIntegerValueList(columnIdentityKey As IdentityKey, ByRef value As IntegerValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing

            If TryGetCellValue(columnIdentityKey, cellValue) Then
                Return cast2integerValueList(cellValue, value)
            End If

            Return False

        End Function

        ''' <summary>
        ''' Try get INTEGER value list cell value from row using column identity source key.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetIntegerValueList(columnIdentitySourceKey As String, ByRef value As IntegerValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' A String argument selects this overload, so the text is matched as a column identity
            ' source key.
            If TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                Return cast2integerValueList(cellValue, value)
            End If

            Return False

        End Function

#End Region

#End Region

#Region "Get value"

        ''' <summary>
        ''' Cast cell value to INTEGER value list.
        ''' </summary>
        ''' <param name="cellValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CastCellValueToIntegerValueList(cellValue As CellValueBase) As IntegerValueList

            ' A null cell value fails this TypeOf test, so Nothing in gives Nothing out. A cell
            ' holding another kind of value also gives Nothing.
            If TypeOf cellValue Is IntegerValueList Then
                Return DirectCast(cellValue, IntegerValueList)
            End If

            Return Nothing

        End Function

#Region "Get value using column base"

        ''' <summary>
        ''' Get INTEGER value list cell value from row using column base.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIntegerValueList(column As ColumnBase) As IntegerValueList

            ' Nothing is returned both when the row has no cell for the column and when the cell
            ' is not an integer value list, so a caller cannot tell these cases apart from the
            ' result.
            Dim cellValue As CellValueBase = GetCellValue(column)

            If cellValue IsNot Nothing Then
                Return CastCellValueToIntegerValueList(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#Region "Get value using column key"

        ''' <summary>
        ''' Get INTEGER value list cell value from row using column key.
        ''' </summary>
        ''' <param name="columnKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIntegerValueList(columnKey As ColumnKey) As IntegerValueList

            Dim cellValue As CellValueBase = GetCellValue(columnKey)

            If cellValue IsNot Nothing Then
                Return CastCellValueToIntegerValueList(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#Region "Get value usign identity key"

        ''' <summary>
        ''' Get INTEGER value list cell value from row using column identity.
        ''' </summary>
        ''' <param name="columnIdentity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIntegerValueList(columnIdentity As IdentityBase) As IntegerValueList

            ' The identity overloads share the column overload's rule: a missing cell and a cell
            ' of another kind both give Nothing.
            Dim cellValue As CellValueBase = GetCellValue(columnIdentity)

            If cellValue IsNot Nothing Then
                Return CastCellValueToIntegerValueList(cellValue)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Get INTEGER value list cell value from row using column identity key.
        ''' </summary>
        ''' <param name="columnIdentityKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIntegerValueList(columnIdentityKey As IdentityKey) As IntegerValueList

            Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)

            If cellValue IsNot Nothing Then
                Return CastCellValueToIntegerValueList(cellValue)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Get INTEGER value list cell value from row using column identity source key.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIntegerValueList(columnIdentitySourceKey As String) As IntegerValueList

            ' A String argument selects this overload, so the text is matched as a column identity
            ' source key.
            Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)

            If cellValue IsNot Nothing Then
                Return CastCellValueToIntegerValueList(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#End Region

#End Region

#Region "MEASURE VALUE"

#Region "Try get value"

        ''' <summary>
        ''' Try cast cell value to MEASURE value.
        ''' </summary>
        ''' <param name="cellValue"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TryCastCellValueToMeasureValue(cellValue As CellValueBase, ByRef value As MeasureValue) As Boolean

            ' TypeOf is False for Nothing, so a null cell value makes this return False rather
            ' than throw.
            If TypeOf cellValue Is MeasureValue Then
                ' Value is written only on success. On False the caller's variable keeps whatever
                ' it held before the call, so callers must test the Boolean result and not the
                ' variable.
                value = DirectCast(cellValue, MeasureValue)
                Return True
            End If

            Return False

        End Function

#Region "Try get value using column base"

        ''' <summary>
        ''' Try get MEASURE value cell value from row using column base.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetMeasureValue(column As ColumnBase, ByRef value As MeasureValue) As Boolean

            ' Initialised to Nothing because it is passed ByRef to the lookup and read only after
            ' a successful lookup.
            Dim cellValue As CellValueBase = Nothing

            ' When the lookup fails, the cast is skipped and this method does not write value.
            ' Value is set here only when the cell exists and holds a MeasureValue.
            If TryGetCellValue(column, cellValue) Then
                ' True only when the cell exists and holds a MeasureValue. False when the cell
                ' exists but holds another kind of value.
                Return TryCastCellValueToMeasureValue(cellValue, value)
            End If

            Return False

        End Function

#End Region

#Region "Try get value using column key"

        ''' <summary>
        ''' Try get MEASURE value cell value from row using column key.
        ''' </summary>
        ''' <param name="columnKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetMeasureValue(columnKey As ColumnKey, ByRef value As MeasureValue) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' Same two-step pattern as the column overload. Only the lookup key differs, so a
            ' change to the cast rule applies to every overload at once.
            If TryGetCellValue(columnKey, cellValue) Then
                Return TryCastCellValueToMeasureValue(cellValue, value)
            End If

            Return False

        End Function

#End Region

#Region "Try get value using column identity"

        ''' <summary>
        ''' Try get MEASURE value cell value from row using column identity.
        ''' </summary>
        ''' <param name="columnIdentity"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetMeasureValue(columnIdentity As IdentityBase, ByRef value As MeasureValue) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' The IdentityBase, IdentityKey and source key overloads differ only in the lookup
            ' they pass to TryGetCellValue. The cast step and the meaning of the result are the
            ' same.
            If TryGetCellValue(columnIdentity, cellValue) Then
                Return TryCastCellValueToMeasureValue(cellValue, value)
            End If

            Return False

        End Function

        ''' <summary>
        ''' Try get MEASURE value cell value from row using column identity key.
        ''' </summary>
        ''' <param name="columnIdentityKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetMeasureValue(columnIdentityKey As IdentityKey, ByRef value As MeasureValue) As Boolean

            Dim cellValue As CellValueBase = Nothing

            If TryGetCellValue(columnIdentityKey, cellValue) Then
                Return TryCastCellValueToMeasureValue(cellValue, value)
            End If

            Return False

        End Function

        ''' <summary>
        ''' Try get MEASURE value cell value from row using column identity source key.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetMeasureValue(columnIdentitySourceKey As String, ByRef value As MeasureValue) As Boolean

            Dim cellValue As CellValueBase = Nothing

            ' A String argument selects this overload, so the text is matched as a column identity
            ' source key.
            If TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                Return TryCastCellValueToMeasureValue(cellValue, value)
            End If

            Return False

        End Function

#End Region

#End Region

#Region "Get value"

        ''' <summary>
        ''' Cast cell value to MEASURE value.
        ''' </summary>
        ''' <param name="cellValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CastCellValueToMeasureValue(cellValue As CellValueBase) As MeasureValue

            ' Same rule as the integer list cast: Nothing comes back both for a null input and for
            ' a cell that holds another kind of value.
            If TypeOf cellValue Is MeasureValue Then
                Return DirectCast(cellValue, MeasureValue)
            End If

            Return Nothing

        End Function

#Region "Get value using column base"

        ''' <summary>
        ''' Get MEASURE value cell value from row using column base.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMeasureValue(column As ColumnBase) As MeasureValue

            ' As with the integer list getters, Nothing covers both a missing cell and a cell of
            ' another kind.
            Dim cellValue As CellValueBase = GetCellValue(column)

            If cellValue IsNot Nothing Then
                Return CastCellValueToMeasureValue(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#Region "Get value using column key"

        ''' <summary>
        ''' Get MEASURE value cell value from row using column key.
        ''' </summary>
        ''' <param name="columnKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMeasureValue(columnKey As ColumnKey) As MeasureValue

            Dim cellValue As CellValueBase = GetCellValue(columnKey)

            If cellValue IsNot Nothing Then
                Return CastCellValueToMeasureValue(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#Region "Get value usign identity key"

        ''' <summary>
        ''' Get MEASURE value cell value from row using column identity.
        ''' </summary>
        ''' <param name="columnIdentity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMeasureValue(columnIdentity As IdentityBase) As MeasureValue

            ' The identity overloads share the column overload's rule: a missing cell and a cell
            ' of another kind both give Nothing.
            Dim cellValue As CellValueBase = GetCellValue(columnIdentity)

            If cellValue IsNot Nothing Then
                Return CastCellValueToMeasureValue(cellValue)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Get MEASURE value cell value from row using column identity key.
        ''' </summary>
        ''' <param name="columnIdentityKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMeasureValue(columnIdentityKey As IdentityKey) As MeasureValue

            Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)

            If cellValue IsNot Nothing Then
                Return CastCellValueToMeasureValue(cellValue)
            End If

            Return Nothing

        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
