Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Units

' Members of CellSortKey that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace CellSorting
''' <summary>
''' Derives sort-key type information for a cell from its column and text. SetTypeName records the
''' column's ColumnType in _columnType and picks _typeName from that type; for MeasureValue columns
''' the choice goes by the column's UnitType, and a few branches also look at the cell text.
''' ParseColumnType goes the other way, turning type text into a ColumnType by matching enum member
''' names without regard to case. SetTypeName needs a column that is not Nothing, since it reads
''' ColumnType before any other step.
''' </summary>
Friend Class CellSortKey : Implements IComparable(Of CellSortKey)

        ''' <summary>
        ''' Records the column type and derives the type name from the column type, and for measures
        ''' from the unit. Unit types not listed below, and Table columns, leave the current type
        ''' name unchanged.
        ''' </summary>
        Private Sub SetTypeName(column As ColumnBase, value As String)

            ' Column types with no Case here leave both _columnType and _typeName unchanged, so
            ' values from an earlier call remain.
            Select Case column.ColumnType
                Case ColumnType.MeasureValue
                    _columnType = ColumnType.MeasureValue

                    ' Measure columns must be MeasureValueColumnBase, or this cast throws.
                    Select Case CType(column, MeasureValueColumnBase).UnitType

                        ' Time and Temperature are the only unit types whose type name depends on
                        ' the cell text; every other listed unit assigns a fixed name whatever the
                        ' value is. A unit type with no Case leaves _typeName as it was, while
                        ' _columnType has already been set to MeasureValue.
                        Case UnitType.Time

                            ' Nothing and empty text both take the Else branch, so ToLower is
                            ' never called on Nothing.
                            If Not String.IsNullOrEmpty(value) Then
                                ' Matching is lower-case, so "NEG_INF" and "neg_inf" take the same
                                ' branch.
                                Select Case CType(value, String).ToLower

                                    Case "neg_inf"
                                        _typeName = ""

                                    Case "pos_inf"
                                        _typeName = ""

                                    Case Else
                                        _typeName = ""
                                End Select

                            Else
                                _typeName = ""
                            End If

                        Case UnitType.AbsorbedDose
                            _typeName = ""

                        Case UnitType.Luminance
                            _typeName = ""

                        ' Follows the same shape as Time: blank text is handled before ToLower
                        ' runs, and text matching no Case takes the Else branch.
                        Case UnitType.Temperature

                            If Not String.IsNullOrEmpty(value) Then
                                Select Case value.ToLower

                                    Case ""
                                        _typeName = ""

                                    Case ""
                                        _typeName = ""

                                    Case Else
                                        _typeName = ""
                                End Select

                            Else
                                _typeName = ""
                            End If

                        Case UnitType.Monetary
                            _typeName = ""

                        Case UnitType.Length
                            _typeName = ""

                        Case UnitType.Angle
                            _typeName = ""

                        Case UnitType.Power
                            _typeName = ""

                        Case UnitType.SolidAngle
                            _typeName = ""

                        Case UnitType.Volume
                            _typeName = ""

                        Case UnitType.Mass
                            _typeName = ""

                        Case UnitType.Area
                            _typeName = ""

                        Case UnitType.Unknown
                            _typeName = ""

                        Case UnitType.Concept
                            _typeName = ""

                        Case UnitType.DoseEquivalent
                            _typeName = ""

                        Case UnitType.Force
                            _typeName = ""

                    End Select

                ' Boolean, Logical and Double each assign a fixed type name and never read value.
                Case ColumnType.Boolean
                    _columnType = ColumnType.Boolean
                    _typeName = ""

                ' _columnType is set before the text is inspected, so it is Date for every value,
                ' including Nothing.
                Case ColumnType.[Date]
                    _columnType = ColumnType.[Date]

                    ' Unlike the Time branches, this test also treats whitespace-only text as
                    ' blank.
                    If String.IsNullOrWhiteSpace(CType(value, String)) = False Then
                        ' Both the value and the labels are lower-cased, so any casing matches,
                        ' e.g. "PosInf" matches "posinf".
                        Select Case CType(value, String).ToLower
                            ' Each infinity label is accepted in two spellings, with and without
                            ' an underscore; for example "Pos_Inf" lowers to "pos_inf" and matches
                            ' the third Case.
                            Case "posinf".ToLower
                                _typeName = ""

                            Case "neginf".ToLower
                                _typeName = ""

                            Case "pos_inf".ToLower
                                _typeName = ""

                            Case "neg_inf".ToLower
                                _typeName = ""


                            ' Any date text other than the four labels lands here.
                            Case Else
                                _typeName = ""
                        End Select

                    Else
                        _typeName = ""
                    End If

                Case ColumnType.Logical
                    _columnType = ColumnType.Logical
                    _typeName = ""

                ' Blank text is tested with IsNullOrEmpty, so whitespace-only text such as "  "
                ' goes on to the Select instead of being handled as blank, unlike in the Date
                ' branch.
                Case ColumnType.TimeOfDay
                    _columnType = ColumnType.TimeOfDay

                    If String.IsNullOrEmpty(value) Then
                        _typeName = ""
                    Else

                        Select Case CType(value, String).ToLower

                            Case ""
                                _typeName = ""

                            Case ""
                                _typeName = ""

                            ' Matching happens after lower-casing, so "Incomplete" and
                            ' "INCOMPLETE" both select this branch.
                            Case "incomplete"
                                _typeName = ""

                            Case Else
                                _typeName = ""
                        End Select
                    End If

                ' Table records only the column type; _typeName keeps whatever value it already
                ' held.
                Case ColumnType.Table
                    _columnType = ColumnType.Table

                Case ColumnType.Enumeration
                    _columnType = ColumnType.Enumeration
                    ' Enumeration, Dimension and Text columns use the cell text itself as the type
                    ' name.
                    _typeName = value

                ' The text is stored exactly as given, with no lower-casing, so "Pos_Inf" keeps
                ' that casing here.
                Case ColumnType.Dimension
                    _columnType = ColumnType.Dimension
                    _typeName = value

                Case ColumnType.Double
                    _columnType = ColumnType.Double
                    _typeName = ""

                Case ColumnType.String
                    _columnType = ColumnType.String
                    _typeName = value

            End Select

        End Sub

        ''' <summary>
        ''' Matches the enum member names without regard to case, e.g. "measure" gives Measure.
        ''' Unknown text falls back to Text rather than failing. Null text throws.
        ''' </summary>
        Private Function ParseColumnType(text As String) As DataModel.Columns.ColumnType
            ' Each Case compares against the upper-cased enum name; for example "timeofday"
            ' upper-cases to "TIMEOFDAY" and returns TimeOfDay.
            Select Case text.ToUpper

                Case DataModel.Columns.ColumnType.[Boolean].ToString.ToUpper
                    Return DataModel.Columns.ColumnType.[Boolean]

                Case DataModel.Columns.ColumnType.[Date].ToString.ToUpper
                    Return DataModel.Columns.ColumnType.[Date]

                Case DataModel.Columns.ColumnType.Logical.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.Logical

                Case DataModel.Columns.ColumnType.Double.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.Double

                Case DataModel.Columns.ColumnType.MeasureValue.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.MeasureValue

                Case DataModel.Columns.ColumnType.Table.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.Table

                Case DataModel.Columns.ColumnType.Enumeration.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.Enumeration

                Case DataModel.Columns.ColumnType.Dimension.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.Dimension

                Case DataModel.Columns.ColumnType.TimeOfDay.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.TimeOfDay

                Case DataModel.Columns.ColumnType.String.ToString.ToUpper
                    Return DataModel.Columns.ColumnType.String

                ' Text naming no listed member, for example "abc" or a ColumnType member absent
                ' from this list, returns String, the same result as an explicit String match.
                Case Else
                    Return DataModel.Columns.ColumnType.String
            End Select
        End Function

End Class
End Namespace
