' Pairs a row-group property definition with an optional explicitly set cell value, falling back
' to the definition's default value when none is set. The Has* checks separate three cases: an
' explicit value, a non-empty explicit value, and a value obtained through the default.
' ResolvedValue applies the same fallback. ConvertToUnit rewrites a stored measure value, single
' or list, from the definition's unit into another unit, and the debugger display reuses the same
' checks to summarise the property.
Namespace DataModel
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class RowGroupProperty
        ''' <summary>
        ''' Leaves Value unset so that ResolvedValue and the HasResolved checks fall back to the
        ''' definition's default.
        ''' </summary>
        Public Sub New(definition As RowGroupPropertyDefinition)
            Me.Definition = definition
            Me.Value = Nothing
        End Sub

        Public Sub New(definition As RowGroupPropertyDefinition, value As CellValueBase)
            Me.Definition = definition
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Definition.Identity.Name
            End Get
        End Property

        Public ReadOnly Property Definition As RowGroupPropertyDefinition

        Public ReadOnly Property HasValue As Boolean
            Get
                Return Not Value Is Nothing
            End Get
        End Property

        Public ReadOnly Property HasNonEmptyValue As Boolean
            Get
                Return Not Value Is Nothing AndAlso Not Value.IsEmpty
            End Get
        End Property

        Public Property Value As CellValueBase

        ''' <summary>
        ''' An explicit value decides on its own, so an explicit empty value gives False even when a
        ''' default exists. Only an unset value falls back to whether the definition has a default,
        ''' and that default counts as non-empty without its IsEmpty being checked.
        ''' </summary>
        Public ReadOnly Property HasResolvedNonEmptyValue As Boolean
            Get
                If HasValue Then
                    Return HasNonEmptyValue
                ElseIf Definition.HasDefaultValue Then
                    Return True
                End If

                Return False
            End Get
        End Property


        Public ReadOnly Property HasResolvedValue As Boolean
            Get
                If HasValue Then
                    Return True
                ElseIf Definition.HasDefaultValue Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Public ReadOnly Property ResolvedValue As CellValueBase
            Get
                If Value IsNot Nothing Then

                    Return Value
                Else
                    Return Definition.DefaultValue
                End If
            End Get
        End Property

        Public ReadOnly Property IsReferenceProperty As Boolean
            Get
                Return Definition.IsReference
            End Get
        End Property

        ''' <summary>
        ''' Returns True after converting, and also when the aggregation is neither Single nor List.
        ''' Returns False when there is no explicit value, when the definition has a unit override,
        ''' or when the units cannot be converted. Only the stored Value changes here, not the
        ''' definition's unit.
        ''' </summary>
        Public Function ConvertToUnit(newUnit As Developer.Core.Units.UnitDefinitionBase, model As Model) As Boolean

            If newUnit Is Nothing Then
                Throw New System.ArgumentNullException("newUnit")
            End If

            If Definition.DataType <> Columns.ColumnType.MeasureValue Then
                Throw New InvalidOperationException()
            End If

            ' Unset values are skipped because their default comes from the definition and is not
            ' stored on this property.
            If HasValue AndAlso Not Definition.HasUnitOverride Then
                Dim currentUnit = Definition.Unit(model)

                If Not Application.UnitUtility.CanConvertMeasureValue(currentUnit, newUnit) Then
                    Return False
                End If

                Dim aggregation = Definition.AggregationType

                If aggregation = AggregationType.Single Then
                    ' Single aggregation is expected to hold a MeasureValue here, and any other
                    ' cell type fails the cast.
                    Dim currentValue = CType(Value, Developer.Core.DataCube.DataModel.CellValues.MeasureValue).Value
                    Dim resultValue = Application.UnitUtility.ConvertMeasureValue(currentValue, currentUnit, newUnit)

                    Value = New Developer.Core.DataCube.DataModel.CellValues.MeasureValue(resultValue)

                    Return True
                ElseIf aggregation = AggregationType.List Then

                    ' Builds a fresh list instead of changing the one being enumerated, then
                    ' replaces Value with it once every item is converted.
                    Dim newValues = New Developer.Core.DataCube.DataModel.CellValues.MeasureValueList
                    Dim currentValue As Double
                    Dim result As Double
                    Dim newcell As CellValues.MeasureValue
                    For Each cell In CType(Value, CellValues.MeasureValueList)
                        currentValue = cell.Value
                        result = Application.UnitUtility.ConvertMeasureValue(currentValue, currentUnit, newUnit)
                        newcell = New CellValues.MeasureValue(result)
                        newValues.AddItem(newcell)
                    Next

                    Value = newValues

                    Return True
                End If

                ' Other aggregation types are reported as success without any change.
                Return True
            End If

            Return False
        End Function


#Region "Debug"

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Any exception becomes its message, so evaluating the display in a debugger does
                ' not throw, for example when Definition is Nothing.
                Try

                    If HasValue Then
                        Return String.Format("Value: {0}={1}", Definition.Identity.Name, Value)
                    ElseIf HasResolvedValue Then
                        Return String.Format("Value: {0}={1}", Definition.Identity.Name, ResolvedValue)
                    End If

                    Return String.Format("Property: {0}", Definition.Identity.Name)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property
#End Region

    End Class
End Namespace
