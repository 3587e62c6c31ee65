' Carries a change of unit through the model's stored measure data. ApplyUnitChange works in a
' fixed order: first the measure columns of every table, then the property definitions of the
' group categories, then each group's own property definitions, and last the measure values stored
' on groups. Columns with a unit override and inherited group properties are left unchanged, so
' only data that follows the model's default unit is touched. IsClearingAllRows returns a flag
' kept in a private field.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IComparable(Of Model)

        ''' <summary>
        ''' Collection of Identities
        ''' </summary>
        Private _identities As ModelIdentityCollection

        ''' <summary>
        ''' Model Classifications
        ''' </summary>
        Private _classifications As ModelClassificationCollection

        Private _useUnsafeRowReferences As Boolean

        Private _throwInvalidRowReferenceExceptions As Boolean

        Private _isClearingAllRows As Boolean

        ''' <summary>
        ''' Returns at once for a count unit or when the old and new units are equal. Column and
        ''' group value conversions select by the old unit's type, while definition updates select
        ''' by the new unit's type.
        ''' </summary>
        Friend Sub ApplyUnitChange(ByVal oldUnit As UnitDefinitionBase, ByVal newUnit As UnitDefinitionBase)
            Dim measureColumn As MeasureValueColumnBase

            If TypeOf oldUnit Is CountUnit Then
                Return
            End If

            If Object.Equals(oldUnit, newUnit) Then
                Return
            End If

            For Each modelTable As Table In Me.Tables
                For Each column As ColumnBase In modelTable.Columns
                    If TypeOf column Is MeasureValueColumnBase Then
                        measureColumn = DirectCast(column, MeasureValueColumnBase)
                        ' A column is converted only when it has no unit override, measures the
                        ' same kind of quantity as the old unit and is not already in the new
                        ' unit, so a second call passes over columns already converted.
                        If Not measureColumn.HasUnitOverride AndAlso measureColumn.UnitType = oldUnit.UnitType AndAlso Not Object.Equals(measureColumn.Unit, newUnit) Then
                            measureColumn.ConvertToUnit(newUnit)
                        End If
                    End If
                Next
            Next

            For Each category As RowGroupCategory In Me.GroupCategories
                For Each definition As RowGroupPropertyDefinition In category.Properties
                    If definition.DataType = ColumnType.MeasureValue AndAlso definition.UnitType = newUnit.UnitType Then
                        definition.ApplyUnitDefinition(newUnit, Me)
                    End If
                Next
            Next

            For Each rowGroup As RowGroupBase In Me.Groups
                For Each groupProperty As RowGroupProperty In rowGroup.GroupProperties
                    ' Inherited properties are skipped, so a definition is re-applied only from a
                    ' group that carries the property itself.
                    If Not rowGroup.GroupProperties.IsInherited(groupProperty) AndAlso groupProperty.Definition.DataType = ColumnType.MeasureValue AndAlso groupProperty.Definition.UnitType = newUnit.UnitType Then
                        groupProperty.Definition.ApplyUnitDefinition(newUnit, Me)
                    End If
                Next
            Next

            For Each rowGroup As RowGroupBase In Me.Groups
                For Each groupProperty As RowGroupProperty In rowGroup.GroupProperties
                    ' Only properties that hold a value are converted. The Unit(Me) check skips
                    ' any property whose definition already resolves to the new unit.
                    If groupProperty.Definition.DataType = ColumnType.MeasureValue AndAlso groupProperty.HasValue AndAlso groupProperty.Definition.UnitType = oldUnit.UnitType AndAlso Not Object.Equals(groupProperty.Definition.Unit(Me), newUnit) Then
                        groupProperty.ConvertToUnit(newUnit, Me)
                    End If
                Next
            Next
        End Sub

#Region "Public properties of Model class"






        Friend ReadOnly Property IsClearingAllRows As Boolean
            Get
                Return _isClearingAllRows
            End Get
        End Property








#End Region

    End Class

End Namespace
