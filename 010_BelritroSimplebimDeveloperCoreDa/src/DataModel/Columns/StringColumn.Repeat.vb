' Describes a column of single text values: fixed identity answers plus two summaries computed on
' each read by scanning the owning table's rows. Both summaries return their empty result at once
' when HasValues is false. Otherwise they fetch each row's cell by the column Key and count only
' cells whose status is Available and whose text is neither null nor empty. Nothing is cached, so
' each read walks the rows again, though ValueAvailability can stop early.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Columns

    Public NotInheritable Class StringColumn
        Inherits ColumnBase

#Region "Properties"
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return Constants.DataCube_Core_ColumnTypeAsString_StringColumn
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return ColumnType.String
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.Single
            End Get
        End Property

        ''' <summary>
        ''' Any available non-empty cell sets someContainValue, while an unavailable cell or empty
        ''' text clears allContainValue. Example: rows "a", "" and one unavailable cell give Some,
        ''' rows "a", "b" give All, and only empty or unavailable cells give None.
        ''' </summary>
        Public ReadOnly Property ValueAvailability As ValueAvailablityType
            Get
                If Not HasValues Then
                    Return ValueAvailablityType.None
                Else
                    Dim someContainValue As Boolean = False
                    Dim allContainValue As Boolean = True
                    For Each row As Row In Table.Rows
                        Dim cell As Cell = row.Cells(Key)
                        If cell.Status = CellStatus.Available Then
                            ' An available cell must carry a StringValue, or CType throws
                            ' InvalidCastException.
                            Dim value As String = CType(cell.Value, StringValue).Value
                            If Not String.IsNullOrEmpty(value) Then
                                someContainValue = True
                            Else
                                allContainValue = False
                            End If
                        Else
                            allContainValue = False
                        End If
                        ' Once both a filled and an unfilled cell have been seen the answer can
                        ' only be Some, so the scan stops.
                        If someContainValue And Not allContainValue Then
                            Exit For
                        End If
                    Next
                    If someContainValue And Not allContainValue Then
                        Return ValueAvailablityType.Some
                    End If
                    Return If(someContainValue, ValueAvailablityType.All, ValueAvailablityType.None)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Counts filled cells and distinct texts, compared case-sensitively by the default HashSet
        ''' string comparer. Example: "a", "b" gives UniqueValues, while "a", "b", "a" gives 3 rows
        ''' and 2 distinct values, so MultipleValues.
        ''' </summary>
        Public ReadOnly Property ValueDistribution As ValueDistributionType
            Get
                If Not HasValues Then
                    Return ValueDistributionType.NoValues
                End If

                Dim valueSet As New HashSet(Of String)
                Dim numberOfRows As Integer = 0

                For Each row As Row In Table.Rows
                    Dim cell As Cell = row.Cells(Key)
                    If cell.Status <> CellStatus.Available Then
                        Continue For
                    End If
                    Dim value As String = CType(cell.Value, StringValue).Value
                    If String.IsNullOrEmpty(value) Then
                        Continue For
                    End If
                    numberOfRows += 1
                    If Not valueSet.Contains(value) Then
                        valueSet.Add(value)
                    End If
                Next

                If valueSet.Count = 0 Then
                    Return ValueDistributionType.NoValues
                ElseIf numberOfRows = 1 And valueSet.Count = 1 Then
                    Return ValueDistributionType.SingleValue
                ElseIf valueSet.Count = numberOfRows Then
                    Return ValueDistributionType.UniqueValues
                End If

                Return ValueDistributionType.MultipleValues
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return False
            End Get
        End Property
#End Region

    End Class

End Namespace
