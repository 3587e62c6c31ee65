' Assigns building products to a storey by comparing their vertical extent with the storey's band
' between LowestPoint and HighestPoint. A caller sets the FirstItem, LastItem and OnlyOne flags
' and the two bounds. It then offers each product to one of two methods. TryAddProduct picks one
' storey per product by center height, with overrides for multi-storey objects, columns and slabs,
' and writes the storey name and elevation into the product's row. TryAddProductNonExclusive
' accepts any vertical overlap and writes nothing. Both record accepted references in
' IncludedProducts, refuse a second offer of the same row, and can refuse rows aggregated under a
' building other than _zRow.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Application.Logging
Imports Belritro.simplebim.Developer.Core.Application.Util
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Ontology
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Modules
Imports Belritro.simplebim.Developer.Core.Math

Namespace simplebim.Developer.Core.Modules.IFC4Layers
Public Class BuildingStoreyItem
    Private _buildingStorey As Row
    Private _zRow As Row
    Private _name As String
    Private _elevation As String
    ''' <summary>
    ''' Lower and upper bounds of the storey's band; the center test in TryAddProduct treats it as
    ''' half-open, taking a center at LowestPoint and refusing one at HighestPoint.
    ''' </summary>
    Private _lowestPoint As Double
    Private _highestPoint As Double
    ''' <summary>
    ''' FirstItem drops the lower bound and LastItem drops the upper bound in the center and overlap
    ''' tests, so these storeys also catch products lying below or above every band.
    ''' </summary>
    Private _firstItem As Boolean
    Private _lastItem As Boolean
    ''' <summary>
    ''' When set, both add methods accept any product that passes the duplicate and building checks,
    ''' whatever its height.
    ''' </summary>
    Private _OnlyOne As Boolean
    ''' <summary>
    ''' Holds the reference of every accepted product and acts as the duplicate guard for both add
    ''' methods.
    ''' </summary>
    Private _includedProducts As ReferenceValueList
    Private _Actors As ActorKeyCollection


    Public ReadOnly Property BuildingStorey As Row
        Get
            Return _buildingStorey
        End Get
    End Property
    Public Property FirstItem As Boolean
        Get
            Return _firstItem
        End Get
        Set(value As Boolean)
            _firstItem = value
        End Set
    End Property
    Public Property LastItem As Boolean
        Get
            Return _lastItem
        End Get
        Set(value As Boolean)
            _lastItem = value
        End Set
    End Property
    Public Property LowestPoint As Double
        Get
            Return _lowestPoint
        End Get
        Set(value As Double)
            _lowestPoint = value
        End Set
    End Property
    Public Property HighestPoint As Double
        Get
            Return _highestPoint
        End Get
        Set(value As Double)
            _highestPoint = value
        End Set
    End Property
    Public Property OnlyOne As Boolean
        Get
            Return _OnlyOne
        End Get
        Set(value As Boolean)
            _OnlyOne = value
        End Set
    End Property
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property IncludedProducts As ReferenceValueList
        Get
            Return _includedProducts
        End Get
    End Property
    ''' <summary>
    ''' Builds a new collection on each read by resolving every stored reference through the model
    ''' helper; references that resolve to Nothing are left out, so the count can be lower than
    ''' IncludedProducts.
    ''' </summary>
    Public ReadOnly Property IncludedProductRows As RowCollection
        Get
            Dim res As New RowCollection
            Dim m As Model = _buildingStorey.Model
            For Each rv In _includedProducts
                Dim r As Row = m.Helper.GetTableRow(rv)
                If r IsNot Nothing Then
                    res.Add(r)
                End If
            Next
            Return res
        End Get
    End Property
    Public ReadOnly Property Actors As ActorKeyCollection
        Get
            Return _Actors
        End Get
    End Property

    ''' <summary>
    ''' Follows rows referenced through the aggregation relation depth first and returns True with
    ''' the first row whose table carries the building identity, handing it out through building;
    ''' without such a chain it returns False and leaves building unchanged.
    ''' </summary>
    Private Function containedByBuildingStorey(row As Row, ByRef building As Row) As Boolean
        Dim resContained As RowCollection = Nothing
        If row.Helper.TryGetReferencedRows("BelriTro.simplebim.Core.IfcRelAggregates.Related", resContained) Then
            For Each rowContained In resContained
                If rowContained.Table.Identities.Contains("BelriTro.simplebim.Core.IfcBuilding") Then
                    building = rowContained
                    Return True
                Else
                    ' Recursing climbs the chain, so a product in a storey in a building is traced
                    ' up through the storey to the building.
                    If containedByBuildingStorey(rowContained, building) Then Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Shorthand that switches off the slab rule and the building check by passing
    ''' toleranceForSlabs 0, checkBuilding False and isSlab False, leaving only the multi-storey,
    ''' column and center rules.
    ''' </summary>
    Public Function TryAddProduct(row As Row, center As Double, AABB As AxisAlignedBoundingBox, useLowestPointForMultiStoreyObjects As Boolean, useLowestPointForColumnObjects As Boolean, isColumn As Boolean,
                                  containsIdentity As SemanticIdentity, containedByIdentity As SemanticIdentity, buildingStoreyNameIdentity As SemanticIdentity, containedByNameIdentity As SemanticIdentity, containedByTypeIdentity As SemanticIdentity) As Boolean
        Return TryAddProduct(row, center, AABB, useLowestPointForMultiStoreyObjects, useLowestPointForColumnObjects, True, 0, False, isColumn, False, containsIdentity, containedByIdentity, buildingStoreyNameIdentity, containedByNameIdentity, containedByTypeIdentity)
    End Function

    Public Function TryAddProduct(row As Row, center As Double, AABB As AxisAlignedBoundingBox, useLowestPointForMultiStoreyObjects As Boolean, useLowestPointForColumnObjects As Boolean, useHighestPointForSlabObjects As Boolean, toleranceForSlabs As Double, checkBuilding As Boolean, isColumn As Boolean, isSlab As Boolean,
                                 containsIdentity As SemanticIdentity, containedByIdentity As SemanticIdentity, buildingStoreyNameIdentity As SemanticIdentity, containedByNameIdentity As SemanticIdentity, containedByTypeIdentity As SemanticIdentity) As Boolean
        ' A product already taken by this storey returns False and its row is not written again.
        If Me.IncludedProducts.Contains(row.Reference) Then
            Return False
        End If
        Dim colStoreyName As ColumnBase = Nothing
        Dim colContainedName As ColumnBase = Nothing
        Dim colContainedType As ColumnBase = Nothing
        Dim included As Boolean = False
        ' Because of the ElseIf, the multi-storey rule wins over the column rule. Either rule
        ' marks a product whose box crosses HighestPoint. For example, ZMin 2.0 and ZMax 4.5
        ' against HighestPoint 3.0 is taken here although its center 3.25 lies above the band. The
        ' multi-storey rule is not applied on the last storey.
        If useLowestPointForMultiStoreyObjects Then
            If Not (Me.LastItem) Then 'If product passes more than one buildingstorey
                If AABB.ZMin < Me.HighestPoint AndAlso AABB.ZMax > Me.HighestPoint Then
                    included = True
                End If
            End If
        ElseIf useLowestPointForColumnObjects Then
            If isColumn AndAlso AABB.ZMin < Me.HighestPoint AndAlso AABB.ZMax > Me.HighestPoint Then
                included = True
            End If
        End If

        ' Slab rule, keyed on the top face. The first storey takes a slab whose ZMax is below
        ' HighestPoint plus tolerance. Middle storeys take it when ZMax is in [LowestPoint minus
        ' tolerance, HighestPoint). The last storey always takes it. A slab failing its test
        ' returns False at once, skipping the center rules. Example: HighestPoint 3.0, tolerance
        ' 0.1 and ZMax 3.05 on the first storey is taken.
        If isSlab AndAlso useHighestPointForSlabObjects Then
            If Not (Me.LastItem) Then
                If Me.FirstItem Then
                    If AABB.ZMax < Me.HighestPoint + toleranceForSlabs Then
                        included = True
                    Else
                        Return False
                    End If
                ElseIf AABB.ZMax >= Me.LowestPoint - toleranceForSlabs AndAlso AABB.ZMax < Me.HighestPoint Then
                    included = True
                Else
                    Return False
                End If
            Else
                included = True
            End If
        End If

        ' Runs after the geometry rules but before any write, so a row aggregated under a building
        ' other than _zRow is refused even when included is set; a row with no building ancestor
        ' passes.
        If checkBuilding Then
            ' Check if item is already within a building
            Dim rBldg As Row = Nothing
            If containedByBuildingStorey(row, rBldg) Then
                If Not (rBldg Is _zRow) Then Return False
            End If
        End If

        ' Branches are tried in order: a rule above matched, then OnlyOne, then the center test
        ' chosen by FirstItem, LastItem or neither. Each accepting branch records the reference
        ' and writes Name into the storey-name and contained-by-name columns and _elevation into
        ' the contained-by-type column. Any column whose lookup yields Nothing is skipped.
        If included Then
            IncludedProducts.Add(row.Reference)

            colStoreyName = row.Table.Columns(buildingStoreyNameIdentity.Key)
            colContainedName = row.Table.Columns(containedByNameIdentity.Key)
            colContainedType = row.Table.Columns(containedByTypeIdentity.Key)

            If colStoreyName IsNot Nothing Then
                row.Cells.Add(colStoreyName.Key, Name)
            End If
            If colContainedName IsNot Nothing Then
                row.Cells.Add(colContainedName.Key, Name)
            End If
            If colContainedType IsNot Nothing Then
                row.Cells.Add(colContainedType.Key, _elevation)
            End If

            Return True
        ElseIf Me.OnlyOne Then
            IncludedProducts.Add(row.Reference)

            colStoreyName = row.Table.Columns(buildingStoreyNameIdentity.Key)
            colContainedName = row.Table.Columns(containedByNameIdentity.Key)
            colContainedType = row.Table.Columns(containedByTypeIdentity.Key)

            If colStoreyName IsNot Nothing Then
                row.Cells.Add(colStoreyName.Key, Name)
            End If
            If colContainedName IsNot Nothing Then
                row.Cells.Add(colContainedName.Key, Name)
            End If
            If colContainedType IsNot Nothing Then
                row.Cells.Add(colContainedType.Key, _elevation)
            End If

            Return True
        ElseIf Me.FirstItem Then
            ' The first storey has no floor, so any center below HighestPoint is taken, e.g. a
            ' center of -2.0 with HighestPoint 3.0.
            If center < Me.HighestPoint Then
                IncludedProducts.Add(row.Reference)

                colStoreyName = row.Table.Columns(buildingStoreyNameIdentity.Key)
                colContainedName = row.Table.Columns(containedByNameIdentity.Key)
                colContainedType = row.Table.Columns(containedByTypeIdentity.Key)

                If colStoreyName IsNot Nothing Then
                    row.Cells.Add(colStoreyName.Key, Name)
                End If
                If colContainedName IsNot Nothing Then
                    row.Cells.Add(colContainedName.Key, Name)
                End If
                If colContainedType IsNot Nothing Then
                    row.Cells.Add(colContainedType.Key, _elevation)
                End If

                Return True
            End If
        ElseIf Me.LastItem Then
            ' The last storey has no ceiling, so any center at or above LowestPoint is taken.
            If center >= Me.LowestPoint Then
                IncludedProducts.Add(row.Reference)

                colStoreyName = row.Table.Columns(buildingStoreyNameIdentity.Key)
                colContainedName = row.Table.Columns(containedByNameIdentity.Key)
                colContainedType = row.Table.Columns(containedByTypeIdentity.Key)

                If colStoreyName IsNot Nothing Then
                    row.Cells.Add(colStoreyName.Key, Name)
                End If
                If colContainedName IsNot Nothing Then
                    row.Cells.Add(colContainedName.Key, Name)
                End If
                If colContainedType IsNot Nothing Then
                    row.Cells.Add(colContainedType.Key, _elevation)
                End If

                Return True
            End If
        Else
            ' Middle storeys use the half-open band, so with bounds 3.0 and 6.0 a center of 3.0 is
            ' taken and 6.0 is not. When one band's HighestPoint equals another's LowestPoint, a
            ' center on that boundary matches only the upper band.
            If center >= Me.LowestPoint AndAlso center < Me.HighestPoint Then
                IncludedProducts.Add(row.Reference)

                colStoreyName = row.Table.Columns(buildingStoreyNameIdentity.Key)
                colContainedName = row.Table.Columns(containedByNameIdentity.Key)
                colContainedType = row.Table.Columns(containedByTypeIdentity.Key)

                If colStoreyName IsNot Nothing Then
                    row.Cells.Add(colStoreyName.Key, Name)
                End If
                If colContainedName IsNot Nothing Then
                    row.Cells.Add(colContainedName.Key, Name)
                End If
                If colContainedType IsNot Nothing Then
                    row.Cells.Add(colContainedType.Key, _elevation)
                End If

                Return True
            End If
        End If

        ' Reached when no rule or center test matched; the row is left unchanged.
        Return False

    End Function
    ''' <summary>
    ''' Accepts any vertical overlap rather than one storey per product, so a row can be taken by
    ''' several storeys; it shares IncludedProducts with TryAddProduct and writes no cells.
    ''' </summary>
    Public Function TryAddProductNonExclusive(row As Row, AABB As AxisAlignedBoundingBox, checkBuilding As Boolean) As Boolean
        If IncludedProducts.Contains(row.Reference) Then Return False 'Item was already added

        If checkBuilding Then
            ' Check if item is already within a building
            Dim rBldg As Row = Nothing
            If containedByBuildingStorey(row, rBldg) Then
                If Not (rBldg Is _zRow) Then Return False
            End If
        End If

        If OnlyOne Then
            IncludedProducts.Add(row.Reference)
            Return True
        ElseIf FirstItem Then
            ' The first storey takes any box whose bottom or top is at or below HighestPoint; the
            ' last storey mirrors this against LowestPoint.
            If AABB.ZMin <= HighestPoint OrElse AABB.ZMax <= HighestPoint Then
                IncludedProducts.Add(row.Reference)
                Return True
            End If
        ElseIf LastItem Then
            If AABB.ZMin >= LowestPoint OrElse AABB.ZMax >= LowestPoint Then
                IncludedProducts.Add(row.Reference)
                Return True
            End If
        ElseIf AABB.ZMin <= LowestPoint AndAlso AABB.ZMax >= HighestPoint Then
            IncludedProducts.Add(row.Reference)
            Return True
        ElseIf AABB.ZMin >= LowestPoint AndAlso AABB.ZMin <= HighestPoint Then
            IncludedProducts.Add(row.Reference)
            Return True
        ElseIf AABB.ZMax >= LowestPoint AndAlso AABB.ZMax <= HighestPoint Then
            IncludedProducts.Add(row.Reference)
            Return True
        End If

        ' A box wholly above or below a middle band, or failing the first or last storey's
        ' one-sided test, is refused.
        Return False
    End Function
End Class
End Namespace
