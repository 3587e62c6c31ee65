' Resolves how concrete filling rows relate to their openings, hosts and core layer data in the
' data cube. TryGetFillings follows references forward from a row through core layer rows to their
' filling rows. TryGetOpening works the other way, finding the single row that references an item
' through the core layer filling column. TryGetHost builds on TryGetOpening, and the RowView
' variants map each model result into the model view.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
    Public Class FillingHelper

        ''' <summary>
        ''' The constructor is private because the class has only shared members.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Collects the filling rows reached through each core layer row that this row references,
        ''' merging them into one collection.
        ''' </summary>
        Public Shared Function TryGetFillings(row As Row, ByRef fillings As RowCollection) As Boolean
            Dim concreteCoreLayerRows As RowCollection = Nothing
            Dim newFillings As New RowCollection
            Dim fillingRows As RowCollection
            If row.Helper.TryGetReferencedRows(GlobalBuffer.ConcreteCoreLayerTableKey, _
                                               concreteCoreLayerRows) Then
                For Each concreteCoreLayerRow As Row In concreteCoreLayerRows
                    fillingRows = New RowCollection
                    If concreteCoreLayerRow.Helper.TryGetReferencedRows(GlobalBuffer.ConcreteCoreLayerFillingColumnKey, _
                                                                        fillingRows) Then
                        newFillings.Merge(fillingRows)
                    End If
                Next
            End If

            ' An empty result returns False even when core layer rows were found, and fillings
            ' keeps the caller's value. For example, two core layer rows that each reference one
            ' filling give a count of 2 and return True.
            If newFillings.Count = 0 Then
                Return False
            Else
                fillings = newFillings
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns False for a null or disposed item. It searches the opening table first and then
        ''' the extent table, both through the core layer filling column.
        ''' </summary>
        Public Shared Function TryGetOpening(item As Row, ByRef opening As Row) As Boolean
            Dim openingTable As Table = Nothing
            Dim concreteCoreLayerFillingColumn As ColumnBase = Nothing
            Dim openingReferenceValueList As ReferenceValueList = Nothing

            If item IsNot Nothing AndAlso Not item.IsDisposed Then
                If item.Model.Tables.TryGetTable(GlobalBuffer.ConcreteOpeningTableKey, openingTable) AndAlso _
                   openingTable.TryGetColumn(GlobalBuffer.ConcreteCoreLayerFillingColumnKey, concreteCoreLayerFillingColumn) Then
                    openingReferenceValueList = item.ReferencedBy(openingTable.Key, concreteCoreLayerFillingColumn.Key)
                    ' Zero or several referencing rows mean there is no unique opening, so the
                    ' search falls through to the extent table. With exactly one, the lookup
                    ' result is returned directly, and the extent table is not tried even if the
                    ' lookup fails.
                    If openingReferenceValueList IsNot Nothing AndAlso openingReferenceValueList.Count = 1 Then
                        Return item.Model.Helper.TryGetTableRow(openingReferenceValueList.First, opening)
                    End If
                End If

                ' The same filling column key is reused, so an extent table without that column
                ' yields False.
                If item.Model.Tables.TryGetTable(GlobalBuffer.ConcreteExtentTableKey, openingTable) AndAlso _
                   openingTable.TryGetColumn(GlobalBuffer.ConcreteCoreLayerFillingColumnKey, concreteCoreLayerFillingColumn) Then
                    openingReferenceValueList = item.ReferencedBy(openingTable.Key, concreteCoreLayerFillingColumn.Key)
                    If openingReferenceValueList IsNot Nothing AndAlso openingReferenceValueList.Count = 1 Then
                        Return item.Model.Helper.TryGetTableRow(openingReferenceValueList.First, opening)
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Only an opening that exists in the model and is in scope of this item's model view is
        ''' returned.
        ''' </summary>
        Public Shared Function TryGetInScopeOpening(item As RowView, ByRef opening As RowView) As Boolean
            Dim openingRow As Row = Nothing
            If Not TryGetOpening(item.ModelRow, openingRow) Then
                Return False
            End If
            Return item.Table.ModelView.TryGetInScopeRow(openingRow, opening)
        End Function

        ''' <summary>
        ''' This is the same as TryGetInScopeOpening, but it requires the opening to pass the view's
        ''' filter.
        ''' </summary>
        Public Shared Function TryGetFilteredInOpening(item As RowView, ByRef opening As RowView) As Boolean
            Dim openingRow As Row = Nothing
            If Not TryGetOpening(item.ModelRow, openingRow) Then
                Return False
            End If
            Return item.Table.ModelView.TryGetFilteredInRow(openingRow, opening)
        End Function

        ''' <summary>
        ''' Takes the row found by TryGetOpening and asks which column of the core layer table
        ''' references it. Exactly one reference is required to name a host.
        ''' </summary>
        Public Shared Function TryGetHost(item As Row, ByRef host As Row) As Boolean
            Dim concreteCoreLayerRow As Row = Nothing
            Dim concreteCoreLayerFillingsReferenceValueList As ReferenceValueList = Nothing

            If TryGetOpening(item, concreteCoreLayerRow) Then
                concreteCoreLayerFillingsReferenceValueList = concreteCoreLayerRow.ReferencedByColumn( _
                    Identities.GetIdentity(GlobalBuffer.ConcreteCoreLayerTableKey, item.Model.Cube))

                If concreteCoreLayerFillingsReferenceValueList IsNot Nothing AndAlso concreteCoreLayerFillingsReferenceValueList.Count = 1 Then
                    Return item.Model.Helper.TryGetTableRow(concreteCoreLayerFillingsReferenceValueList.First, host)
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' A host found in the model is still rejected if it is out of scope in the item's model
        ''' view.
        ''' </summary>
        Public Shared Function TryGetInScopeHost(item As RowView, ByRef host As RowView) As Boolean
            Dim hostRow As Row = Nothing
            If Not TryGetHost(item.ModelRow, hostRow) Then
                Return False
            End If
            Return item.Table.ModelView.TryGetInScopeRow(hostRow, host)
        End Function

        ''' <summary>
        ''' A host found in the model is still rejected if the item's model view filters it out.
        ''' </summary>
        Public Shared Function TryGetFilteredInHost(item As RowView, ByRef host As RowView) As Boolean
            Dim hostRow As Row = Nothing
            If Not TryGetHost(item.ModelRow, hostRow) Then
                Return False
            End If
            Return item.Table.ModelView.TryGetFilteredInRow(hostRow, host)
        End Function

    End Class
End Namespace
