Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

''' <summary>
''' Row wrapping functions for operation on table as IfcSpace, IfcZone, Product table.
''' </summary>
Public Class ValuesTableWrapper
    Implements IEnumerable(Of ValuesRowWrapper)

#Region " Wrapped table"

    Private _table As Table

    ''' <summary>
    ''' Wraps the model's value-list table, adding it when the model has none yet.
    ''' </summary>
    Public Sub New(model As Model)
        Dim identity = Identities.GetIdentity(Identities.KEY_TABLE_VALUELISTS, model)
        If model.Tables.Contains(identity) Then
            _table = model.Tables(identity)
        Else
            _table = model.Tables.Add(identity)
        End If
    End Sub

    ''' <summary>
    ''' Wrapped table
    ''' </summary>
    Public ReadOnly Property Table As Table
        Get
            Return _table
        End Get
    End Property

#End Region

#Region " Set task row using non-column bound table "

#Region " Full row "

    ''' <summary>
    ''' Set row.
    ''' </summary>
    ''' <param name="tableKey">Key of table.</param>
    ''' <param name="columnKey">Key of column.</param>
    ''' <param name="type"> Determines values of <see cref="Table.ValuesRestriction"/>. </param>
    ''' <param name="stringOperator">String comparing operator (contains, equals).</param>
    ''' <param name="caseSensitive">If string comparing is case sensitive or not.</param>
    ''' <param name="allowEmptyValues">If connections having empty/null values are also allowed or forbidden by the row.</param>
    ''' <param name="items">Collection of connections / ignored.</param>
    ''' <param name="modelView">ModelView, if table/property is missing, determine restriction source (ModelView / Model). When null, restriction source is always Model.</param>
    Public Sub SetRow(tableKey As String, columnKey As String, type As ValuesType, stringOperator As StringOperator, caseSensitive As Boolean, allowEmptyValues As Boolean, items As IEnumerable(Of String), modelView As DataModelView.ModelView)
        ' The wrapper is not kept, so the constructor's work on this table is the whole effect
        ' of SetRow.
        Dim rowWrapper As New ValuesRowWrapper(Me, tableKey, columnKey, type, stringOperator, caseSensitive, allowEmptyValues, items, modelView)
    End Sub

    ''' <summary>
    ''' Set row.
    ''' </summary>
    ''' <param name="tableKey">Key of table.</param>
    ''' <param name="columnKey">Key of column.</param>
    ''' <param name="type"> Determines values of <see cref="Table.ValuesRestriction"/>. </param>
    ''' <param name="caseSensitive">If string comparing is case sensitive or not.</param>
    ''' <param name="allowEmptyValues">If connections having empty/null values are also allowed or forbidden by the row.</param>     
    ''' <param name="modelView">ModelView, if table/property is missing, determine restriction source (ModelView / Model). When null, restriction source is always Model.</param>
    Public Sub SetRow(tableKey As String, columnKey As String, type As ValuesType, caseSensitive As Boolean, allowEmptyValues As Boolean, modelView As DataModelView.ModelView)
        ' The shorter overload gives no string operator and no items.
        Dim rowWrapper As New ValuesRowWrapper(Me, tableKey, columnKey, type, caseSensitive, allowEmptyValues, modelView)
    End Sub

#End Region

#Region " Get existing task row"

    ''' <summary>
    ''' Get existing row with given keys, type and target. If row is not present in table, try create it and get.
    ''' </summary>
    Public Function [GetOrCreateRow](tableKey As String, columnKey As String, type As ValuesType, modelView As DataModelView.ModelView) As ValuesRowWrapper
        ' Creates a wrapper with no string operator, case-sensitive comparison, empty values
        ' not allowed and no items. Whether an existing row keeps its settings is decided in
        ' ValuesRowWrapper.
        Return New ValuesRowWrapper(Me, tableKey, columnKey, type, Nothing, True, False, Nothing, modelView)
    End Function

    ''' <summary>
    ''' Find existing row with given keys, type and target.
    ''' </summary>
    Public Function TryFindRow(tableKey As String, columnKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView, ByRef row As Row) As Boolean

        Dim foundRow = ValuesRowWrapper.FindExistingRow(Me, tableKey, columnKey, type, target, modelView)

        If foundRow IsNot Nothing Then
            row = foundRow
            Return True
        End If

        ' On False, row is not assigned and keeps whatever the caller passed in. Callers
        ' should test the return value, not row.
        Return False

    End Function

    ''' <summary>
    ''' Try find row by tableKey(s) from column identity and given column key and validation target.
    ''' </summary>
    Public Function TryFindRow(column As ColumnBase, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView, ByRef row As Row) As Boolean

        Dim columnTable As Table = column.Table

        ' Tries every pair of table identity and column identity and stops at the first match,
        ' in the order the Identities collections enumerate. With 2 table identities and 3
        ' column identities, up to 6 lookups are made. If either collection is empty, the
        ' result is False.
        For Each ident As IdentityBase In columnTable.Identities
            For Each colIdent As IdentityBase In column.Identities

                ' The inner TryFindRow assigns row only on success, so failed pairs never
                ' overwrite the caller's value.
                If TryFindRow(ident.SourceKey, colIdent.SourceKey, type, target, modelView, row) Then
                    Return True
                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Try find row by tableKey(s) from column identity and given column key and validation target.
    ''' </summary>
    Public Function HasExistingRowWrapper(column As ColumnBase, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView) As Boolean

        ' The row is only an out slot for TryFindRow; its value is discarded.
        Dim row As Row = Nothing

        Return TryFindRow(column, type, target, modelView, row)

    End Function

    ''' <summary>
    ''' Find existing row with given keys, type and target. 
    ''' </summary>
    Public Function TryGetExistingRowWrapper(column As ColumnBase, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView, ByRef rowWrapper As ValuesRowWrapper) As Boolean

        Dim row As Row = Nothing

        If TryFindRow(column, type, target, modelView, row) Then
            ' A new wrapper is made for each successful call and is not cached on this table
            ' wrapper.
            rowWrapper = New ValuesRowWrapper(row)
            Return True
        End If

        Return False

    End Function

#End Region

#End Region

#Region " Set task row using column bound table "

#Region " Full row "

    ''' <summary>
    ''' Set row.
    ''' </summary>
    ''' <param name="group">RowViewGroup to set restriction row.</param>
    ''' <param name="columnKey">Key of column.</param>
    ''' <param name="type"> Determines values of <see cref="Table.ValuesRestriction"/>. </param>
    ''' <param name="stringOperator">String comparing operator (contains, equals).</param>
    ''' <param name="caseSensitive">If string comparing is case sensitive or not.</param>
    ''' <param name="allowEmptyValues">If connections having empty/null values are also allowed or forbidden by the row.</param>
    ''' <param name="target">Validation target.</param>
    ''' <param name="items">Collection of connections / ignored.</param>
    Public Sub SetRow(group As RowViewGroup, columnKey As String, type As ValuesType, stringOperator As StringOperator, caseSensitive As Boolean, allowEmptyValues As Boolean, target As ValidationTarget, items As IEnumerable(Of String))
        ' Unlike the key-based overloads, this one takes a validation target and no modelView.
        Dim rowWrapper As New ValuesRowWrapper(Me, group, columnKey, type, stringOperator, caseSensitive, allowEmptyValues, target, items)
    End Sub

    ''' <summary>
    ''' Set row.
    ''' </summary>
    ''' <param name="group">RowViewGroup to set restriction row.</param>
    ''' <param name="columnKey">Key of column.</param>
    ''' <param name="type">Determines values of <see cref="Table.ValuesRestriction"/>. </param>
    ''' <param name="caseSensitive">If string comparing is case sensitive or not.</param>
    ''' <param name="allowEmptyValues">If connections having empty/null values are also allowed or forbidden by the row.</param>     
    ''' <param name="target">Validation target.</param>
    Public Sub SetRow(group As RowViewGroup, columnKey As String, type As ValuesType, caseSensitive As Boolean, allowEmptyValues As Boolean, target As ValidationTarget)
        Dim rowWrapper As New ValuesRowWrapper(Me, group, columnKey, type, caseSensitive, allowEmptyValues, target)
    End Sub

#End Region

#Region "Set required row without required values"

    ''' <summary>
    ''' Set required row without required values.
    ''' </summary>
    Public Sub SetRow(group As RowViewGroup, columnKey As String, target As ValidationTarget)

        ' No ValuesType or values are passed; this sets only the required row for the given
        ' column and target.
        Dim rowWrapper As New ValuesRowWrapper(Me, group, columnKey, target)
    End Sub

    ''' <summary>
    ''' Set required row without required values.
    ''' </summary>
    Public Sub SetRow(group As RowViewGroup, require As Boolean)

        ' The Boolean goes straight to the constructor; no column key or target is passed.
        Dim rowWrapper As New ValuesRowWrapper(Me, group, require)
    End Sub

#End Region

#Region " Set task row using column bound table (model view property defined by RowGroupCategory) "

    ''' <summary>
    ''' Set task row having property defined by given RowGroupCategory and key to given property value. When RowGroup is not present in modelView, set this option as true.
    ''' </summary>
    Public Sub SetRow(groupCategory As RowGroupCategory, columnKey As String, target As ValidationTarget, modelView As DataModelView.ModelView)
        ' No ValuesType is passed here, so the row's type is set by the category overload of
        ' the constructor.
        Dim rowWrapper As New ValuesRowWrapper(Me, groupCategory, columnKey, target, modelView)
    End Sub

#End Region

#Region "Get (existing or create new) task row"

    ''' <summary>
    ''' Get existing row with given keys and type. If row is not present in table, try create it and get.
    ''' </summary>
    Public Function [GetOrCreateRow](group As RowViewGroup, columnKey As String, type As ValuesType, target As ValidationTarget) As ValuesRowWrapper

        ' Same defaults as the key-based GetOrCreateRow: no string operator, case sensitive,
        ' empty values not allowed and no items, with the given target.
        Return New ValuesRowWrapper(Me, group, columnKey, type, Nothing, True, False, target, Nothing)
    End Function

#End Region

#Region " Delete row (paired existing row)"

    ''' <summary>
    ''' Delete row (and paired row) from task table.
    ''' </summary>
    Public Function DeleteRow(group As RowViewGroup) As Boolean

        ' IsAllowed is looked up first and IsMissing only when no IsAllowed row exists, so
        ' this method disposes at most one row per call; both lookups use
        ' ValidationTarget.TableOrDefault. It returns False only when neither row is found.
        Dim bl As Row = Nothing

        ''Get booleans

        If Not TryFindRow(group, PropertyConstants.IsAllowed.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault, bl) Then
            If Not TryFindRow(group, PropertyConstants.IsMissing.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault, bl) Then
                Return False
            Else
                ' Disposing the found row is the only deletion step this method takes. A row
                ' with the given group but any other target is not touched.
                bl.Dispose()
            End If
        Else
            bl.Dispose()
        End If

        Return True

    End Function

#End Region

#Region " Finding - by RowViewGroup identity and user defined property key"

    ''' <summary> 
    ''' Try find row by RowViewGroup and given propertyIdentityKey.
    ''' </summary>
    ''' <param name="group">RowGroupView, where row will be searched in Table(View).</param>
    ''' <param name="propertyIdentityKey">Key of user defined property.</param>
    ''' <param name="type">Expected group type (Boolean, Values)</param>
    ''' <param name="row">Row to find.</param>
    ''' <param name="target">Validation target.</param>
    Public Function TryFindRow(group As RowViewGroup, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget, ByRef row As Row) As Boolean

        ' Matches on the group, the property key, the type and the target together. The same
        ' group and key under another target is a different row.
        Dim foundRow = ValuesRowWrapper.FindExistingRow(Me, group, propertyIdentityKey, type, target)

        If foundRow IsNot Nothing Then
            row = foundRow
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region " Finding - by Row Group Category (no group) and user defined property key"

    ''' <summary>
    ''' Try find row having property defined by given group category and given propertyIdentityKey.
    ''' </summary>
    Public Function TryFindRow(groupCategory As RowGroupCategory, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView, ByRef row As Row) As Boolean

        ' No RowViewGroup is involved; the row is matched by category and key, with modelView
        ' passed to the lookup.
        Dim foundRow = ValuesRowWrapper.FindExistingRow(Me, groupCategory, propertyIdentityKey, type, target, modelView)

        If foundRow IsNot Nothing Then
            row = foundRow
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region " Finding/Getting/Creating rowWrapper - by RowViewGroup identity and user defined property key"

    ''' <summary>
    ''' Try find row by RowViewGroup and given propertyIdentityKey.
    ''' </summary>
    Public Function HasExistingRowWrapper(group As RowViewGroup, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget) As Boolean

        ' The row is only an out slot; only the Boolean result is returned.
        Dim row As Row = Nothing

        Return TryFindRow(group, propertyIdentityKey, type, target, row)

    End Function

    ''' <summary>
    ''' Find existing row by RowViewGroup and given propertyIdentityKey.
    ''' </summary>
    Public Function TryGetExistingRowWrapper(group As RowViewGroup, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget, ByRef rowWrapper As ValuesRowWrapper) As Boolean

        Dim row As Row = Nothing

        If TryFindRow(group, propertyIdentityKey, type, target, row) Then
            ' A new wrapper is built around the found row on each call.
            rowWrapper = New ValuesRowWrapper(row)
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region " Finding/Getting/Creating rowWrapper - by Row Group Category (no group) and user defined property key"

    ''' <summary>
    ''' Try find row having property defined by given group category and given propertyIdentityKey.
    ''' </summary>
    Public Function HasExistingRowWrapper(groupCategory As RowGroupCategory, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView) As Boolean

        ' The row is only an out slot; only the Boolean result is returned.
        Dim row As Row = Nothing

        Return TryFindRow(groupCategory, propertyIdentityKey, type, target, modelView, row)

    End Function

    ''' <summary>
    ''' Find existing row having property defined by given group category and given propertyIdentityKey.
    ''' </summary>
    Public Function TryGetExistingRowWrapper(groupCategory As RowGroupCategory, propertyIdentityKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView, ByRef rowWrapper As ValuesRowWrapper) As Boolean

        Dim row As Row = Nothing

        If TryFindRow(groupCategory, propertyIdentityKey, type, target, modelView, row) Then
            ' A new wrapper is built around the found row on each call.
            rowWrapper = New ValuesRowWrapper(row)
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#End Region

#Region "Enumerator"
    Public Function GetEnumerator() As IEnumerator(Of ValuesRowWrapper) Implements IEnumerable(Of ValuesRowWrapper).GetEnumerator
        ' Each call returns an independent enumerator over the current Table.Rows.
        Return New ValuesTableWrapperEnumerator(Me)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Non-generic callers get the same enumerator as the generic path.
        Return GetEnumerator()
    End Function
#End Region

End Class

Public Class ValuesTableWrapperEnumerator
    Implements IEnumerator(Of ValuesRowWrapper)

    Private _table As Table
    Private _rowEnumerator As IEnumerator(Of Row)

    Friend Sub New(parent As ValuesTableWrapper)
        ' Only the table reference is kept; the parent wrapper is not held.
        _table = parent.Table
        ' The row enumerator is taken from Table.Rows when this enumerator is built, not on
        ' the first MoveNext.
        _rowEnumerator = _table.Rows.GetEnumerator
    End Sub

    Public ReadOnly Property Current As ValuesRowWrapper Implements IEnumerator(Of ValuesRowWrapper).Current
        Get
            Dim row As Row = _rowEnumerator.Current
            ' Every read of Current builds a new wrapper, so two reads for the same row give
            ' distinct objects. Compare rows, not wrapper references.
            Return New ValuesRowWrapper(row)
        End Get
    End Property

    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
        Get
            ' Shares the generic Current, so it also returns a new wrapper on each read.
            Return Me.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return _rowEnumerator.MoveNext
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        ' Reset is forwarded as is; its behaviour is whatever the row enumerator does.
        _rowEnumerator.Reset()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' After disposal both fields are Nothing, so MoveNext, Current and Reset must not be
        ' called again. A second Dispose call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                _table = Nothing
                _rowEnumerator = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Dispose(Boolean) is Overridable, so a derived class may add a finalizer. This call
        ' keeps that finalizer from running after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
