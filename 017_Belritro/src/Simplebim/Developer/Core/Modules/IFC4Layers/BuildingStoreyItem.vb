Option Strict On
Option Explicit On
Option Infer On


Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4


Namespace Simplebim.Developer.Core.Modules.IFC4Layers


''' <summary>
''' Represents a building storey in DC
''' </summary>
<Obsolete>
Public Class BuildingStoreyItem

    ''' <summary>
    ''' The row in the "appliedToSpatialObjects" table.
    ''' </summary>
    Private _Storey As Row

    ''' <summary>
    ''' The row in the "ifcbuildingstorey" table.
    ''' </summary>
    Private _ifcStoreyRow As Row

    ''' <summary>
    ''' Represents the name of the building storey
    ''' </summary>
    Private _Name As String

    ''' <summary>
    ''' Represents the table name of building storey
    ''' </summary>
    Private _NaturalTableName As String

    ''' <summary>
    ''' The lowest point of the storey
    ''' </summary>
    Private _LowestPoint As Double

    ''' <summary>
    ''' The highest point of the storey
    ''' </summary>
    Private _HighestPoint As Double

    ''' <summary>
    ''' Indicates whether this is the first occurence of a building storey
    ''' </summary>
    Private _IsFirstItem As Boolean = False

    ''' <summary>
    ''' Indicates whether this is the last occurence of a building storey
    ''' </summary>
    Private _IsLastItem As Boolean = False


    ''' <summary>
    ''' Building storey which has a single item
    ''' </summary>
    Private _OnlyOne As Boolean = False

    ''' <summary>
    ''' The product collection
    ''' </summary>
    Private _Elements As New ReferenceValueList

    ''' <summary>
    ''' The actor collection
    ''' </summary>
    Private _Actors As New Actor3DKeyCollection

    ''' <summary>
    ''' Gets the storey row in the "appliedToSpatialObject" table
    ''' </summary>
    <Obsolete>
    Public ReadOnly Property BuildingStorey As Row
        Get
            BuildingStorey = _Storey
        End Get
    End Property


    ''' <summary>
    ''' Indicates whether this is the first occurence of this building storey
    ''' </summary>
    <Obsolete>
    Public Property FirstItem As Boolean
        Get
            FirstItem = _IsFirstItem
        End Get
        Set
            _IsFirstItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether this is the last occurence of this building storey
    ''' </summary>
    <Obsolete>
    Public Property LastItem As Boolean
        Get
            LastItem = _IsLastItem
        End Get
        Set
            _IsLastItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the lowest point of the storey
    ''' </summary>
    <Obsolete>
    Public Property LowestPoint As Double
        Get
            LowestPoint = _LowestPoint
        End Get
        Set
            _LowestPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the highest point of the storey
    ''' </summary>
    <Obsolete>
    Public Property HighestPoint As Double
        Get
            HighestPoint = _HighestPoint
        End Get
        Set

            _HighestPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the building storey name
    ''' </summary>
    <Obsolete>
    Public ReadOnly Property Name As String
        Get
            Name = _Name
        End Get

    End Property


    ''' <summary>
    ''' Indicates whether this Building Storey has a single item
    ''' </summary>
    <Obsolete>
    Public Property OnlyOne As Boolean
        Get
            OnlyOne = _OnlyOne
        End Get
        Set
            _OnlyOne = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the list of elements 
    ''' </summary>
    <Obsolete>
    Public ReadOnly Property IncludedProducts As ReferenceValueList
        Get
            IncludedProducts = _Elements
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of elements 
    ''' </summary>
    <Obsolete>
    Public ReadOnly Property IncludedProductRows As RowCollection
        Get
            Dim resultList As New RowCollection

            Dim storeyModel As Model

            storeyModel = Me._Storey.Model

            ' References that no longer resolve to a row are skipped. A new collection is built on
            ' every call.
            For Each productRef As ReferenceValue In _Elements
                Dim resultRow As Row = Nothing
                resultRow = storeyModel.Helper.GetTableRow(productRef)
                If (resultRow Is Nothing) Then
                    Continue For
                End If

                resultList.Add(resultRow)
            Next

            IncludedProductRows = resultList
        End Get
    End Property


    ''' <summary>
    ''' Gets the actor collection
    ''' </summary>
    <Obsolete>
    Public ReadOnly Property Actors As Actor3DKeyCollection
        Get
            Actors = _Actors
        End Get
    End Property


    ''' <summary>
    ''' Creates a storey item
    ''' </summary>
    <Obsolete>
    Friend Sub New(buildingStorey As Row, name As String)
        Me._Storey = buildingStorey
        Me._Name = name
        Me._NaturalTableName = Libraries.IFC4.Identities.GetNaturalLanguageName(buildingStorey.Table.Name, True)
        ' If no storey is reachable from this row, _ifcStoreyRow stays Nothing.
        Me.TryGetStoreyRow(buildingStorey, Me._ifcStoreyRow)
    End Sub


    ''' <summary>
    ''' Tries to get the building storey row
    ''' </summary>
    Private Function TryGetStoreyRow(ByVal product As Row, ByRef resultRow As Row) As Boolean

        Dim productRefs As RowCollection = Nothing

        ' Walks the ContainedInStructure references depth-first and returns the first row whose
        ' table has the building-storey identity. If nothing is found, resultRow is left
        ' unchanged.
        If (product.Helper.TryGetReferencedRows(IfcConstants.ContainedInStructure, productRefs)) Then

            For Each referencedRow As Row In productRefs

                If (referencedRow.Table.Identities.Contains(IfcConstants.IfcBuildingStorey)) Then
                    resultRow = referencedRow
                    Return True
                End If

                If (TryGetStoreyRow(referencedRow, resultRow)) Then
                    Return True
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Tries to add a product to the building storey
    ''' </summary>
    ''' <param name="row">The product row to be added</param>
    ''' <param name="center">The center of the product to be added</param>
    ''' <param name="AABB">The Bounding Box of the product to be added</param>
    ''' <param name="useLowestPointForMultiStoreyObjects">Indicates whether to use lowest point for multi-storey objects</param>
    ''' <param name="useLowestPointForColumnObjects">Indicates whether to use lowest point for column object</param>
    ''' <param name="isColumn">Indicates whether it is a column object</param>
    ''' <param name="buildingStoreyNameIdentity">The building storey name identity</param>
    ''' <param name="containedByNameIdentity">The containedby name identity</param>
    ''' <param name="containedByTypeIdentity">The containedby type identity</param>
    ''' <returns>True if successfully added, else, false</returns>
    <Obsolete>
    Public Function TryAddProduct(ByVal row As Row, ByVal center As Double, ByVal AABB As AxisAlignedBoundingBox, ByVal useLowestPointForMultiStoreyObjects As Boolean, ByVal useLowestPointForColumnObjects As Boolean, ByVal isColumn As Boolean,
                                  ByVal containsIdentity As SemanticIdentity, ByVal containedByIdentity As SemanticIdentity, ByVal buildingStoreyNameIdentity As SemanticIdentity, ByVal containedByNameIdentity As SemanticIdentity, ByVal containedByTypeIdentity As SemanticIdentity) As Boolean


        ' Slab handling and the building check are off in this overload. Passing True for the slab
        ' option has no effect because isSlab is False.
        Return Me.TryAddProduct(row, center, AABB, useLowestPointForMultiStoreyObjects, useLowestPointForColumnObjects, True, 0, False, isColumn, False, containsIdentity, containedByIdentity, buildingStoreyNameIdentity, containedByNameIdentity, containedByTypeIdentity)


    End Function


    ''' <summary>
    ''' Tries to add a product to the building storey
    ''' </summary>
    ''' <param name="row">The product row to be added</param>
    ''' <param name="center">The center of the product to be added</param>
    ''' <param name="AABB">The Bounding Box of the product to be added</param>
    ''' <param name="useLowestPointForMultiStoreyObjects">Indicates whether to use lowest point for multi-storey objects</param>
    ''' <param name="useLowestPointForColumnObjects">Indicates whether to use lowest point for column object</param>
    ''' <param name="useHighestPointForSlabObjects">Indicates whether to use highest point for slab object</param>
    ''' <param name="toleranceForSlabs">Indicates the tolerance for slab objects</param>
    ''' <param name="isColumn">Indicates whether it is a column object</param>
    ''' <param name="isSlab">Indicates whether it is a slab object</param>
    ''' <param name="containsIdentity">The contains identity</param>    
    ''' <param name="containedByIdentity">The containedBy identity</param>
    ''' <param name="buildingStoreyNameIdentity">The building storey name identity</param>
    ''' <param name="containedByNameIdentity">The containedby name identity</param>
    ''' <param name="containedByTypeIdentity">The containedby type identity</param>
    ''' <param name="checkBuilding">Indicates whether to check whether the product is already in a building</param>
    ''' <returns>True if successfully added, else, false</returns>
    Public Function TryAddProduct(ByVal row As Row, ByVal center As Double, ByVal AABB As AxisAlignedBoundingBox, ByVal useLowestPointForMultiStoreyObjects As Boolean, ByVal useLowestPointForColumnObjects As Boolean, ByVal useHighestPointForSlabObjects As Boolean, ByVal toleranceForSlabs As Double, ByVal checkBuilding As Boolean, ByVal isColumn As Boolean, ByVal isSlab As Boolean,
                                  ByVal containsIdentity As SemanticIdentity, ByVal containedByIdentity As SemanticIdentity, ByVal buildingStoreyNameIdentity As SemanticIdentity, ByVal containedByNameIdentity As SemanticIdentity, ByVal containedByTypeIdentity As SemanticIdentity) As Boolean

        ' A product already in this storey is refused, so its cells are never written twice.
        If (Me.IncludedProducts.Contains(row.Reference)) Then Return False

        Dim nameColumn As ColumnBase = Nothing
        Dim containedByNameColumn As ColumnBase = Nothing
        Dim containedType As ColumnBase = Nothing
        Dim intersectHighestPoint As Boolean = False

        ' A box that starts below this storey's top and ends above it is assigned here, whatever
        ' its centre. For example, with a top of 3 and a box from 1 to 5, the centre is 3, and the
        ' range test further down would reject it. The last storey is skipped because it has no
        ' storey above to share the product with.
        If useLowestPointForMultiStoreyObjects Then

            If Not _IsLastItem Then

                If AABB.ZMin < HighestPoint Then

                    If AABB.ZMax > HighestPoint Then

                        intersectHighestPoint = True

                    End If
                End If

            End If
        Else

            ' This column check runs only when the multi-storey option is off, and unlike it, it
            ' also applies to the last storey.
            If useLowestPointForColumnObjects Then

                If isColumn Then

                    If AABB.ZMin < HighestPoint AndAlso AABB.ZMax > HighestPoint Then

                        intersectHighestPoint = True

                    End If
                End If

            End If
        End If

        ' For slabs the top face decides, and this block can return False early, so a rejected
        ' slab never reaches the centre tests below.
        If isSlab = True Then

            '########################Slab Use Highest Point Implementation########################

            If useHighestPointForSlabObjects Then

                If Not LastItem Then

                    If FirstItem Then
                        ' First storey: any slab whose top is below this storey's top plus the
                        ' tolerance. For example, with a top of 3 and a tolerance of 0.1, a slab
                        ' top of 3.05 is accepted.
                        If AABB.ZMax < HighestPoint + toleranceForSlabs Then
                            intersectHighestPoint = True
                        Else
                            Return False
                        End If

                    Else

                        ' Middle storeys: the slab top must be in [LowestPoint - tolerance,
                        ' HighestPoint). The tolerance widens only the lower bound.
                        If AABB.ZMax >= LowestPoint - toleranceForSlabs AndAlso AABB.ZMax < HighestPoint Then
                            intersectHighestPoint = True
                        Else
                            Return False
                        End If

                    End If

                Else
                    ' The last storey accepts every slab that reaches this point.
                    intersectHighestPoint = True
                End If

            End If
        End If

        ' If the product is already contained in a storey other than this one, it is rejected. A
        ' product with no containing storey goes on to the elevation tests.
        If checkBuilding Then

            Dim storey As Row = Nothing

            Dim result As Boolean = TryGetStoreyRow(row, storey)

            If result = True AndAlso Not (storey = Me._ifcStoreyRow) Then
                Return False
            End If

        End If

        ' The storey name is written to both the name column and the contained-by column, and the
        ' natural-language table name to the type column. Any of these columns missing from the
        ' product's table is skipped without error.
        If intersectHighestPoint = True Then

            Me.IncludedProducts.Add(row.Reference)

            nameColumn = row.Table.Columns(buildingStoreyNameIdentity.Key)
            containedByNameColumn = row.Table.Columns(containedByNameIdentity.Key)
            containedType = row.Table.Columns(containedByTypeIdentity.Key)

            If (nameColumn IsNot Nothing) Then row.Cells.Add(nameColumn.Key, Name)
            If (containedByNameColumn IsNot Nothing) Then row.Cells.Add(containedByNameColumn.Key, Name)
            If (containedType IsNot Nothing) Then row.Cells.Add(containedType.Key, _NaturalTableName)

            Return True

        End If

        ' A storey that is the only one takes every product regardless of elevation.
        If Me.OnlyOne = True Then

            Me.IncludedProducts.Add(row.Reference)

            nameColumn = row.Table.Columns(buildingStoreyNameIdentity.Key)
            containedByNameColumn = row.Table.Columns(containedByNameIdentity.Key)
            containedType = row.Table.Columns(containedByTypeIdentity.Key)

            If (nameColumn IsNot Nothing) Then row.Cells.Add(nameColumn.Key, Name)
            If (containedByNameColumn IsNot Nothing) Then row.Cells.Add(containedByNameColumn.Key, Name)
            If (containedType IsNot Nothing) Then row.Cells.Add(containedType.Key, _NaturalTableName)

            Return True

        End If

        ' The first storey has no lower bound, so products below every storey land here.
        If Me.FirstItem = True Then

            If center < Me.HighestPoint Then

                Me.IncludedProducts.Add(row.Reference)

                nameColumn = row.Table.Columns(buildingStoreyNameIdentity.Key)
                containedByNameColumn = row.Table.Columns(containedByNameIdentity.Key)
                containedType = row.Table.Columns(containedByTypeIdentity.Key)

                If (nameColumn IsNot Nothing) Then row.Cells.Add(nameColumn.Key, Name)
                If (containedByNameColumn IsNot Nothing) Then row.Cells.Add(containedByNameColumn.Key, Name)
                If (containedType IsNot Nothing) Then row.Cells.Add(containedType.Key, _NaturalTableName)

                Return True

            End If

            Return False

        End If

        ' The last storey has no upper bound, so products above every storey land here.
        If Me.LastItem = True Then

            If center < Me.LowestPoint Then Return False

            Me.IncludedProducts.Add(row.Reference)

            nameColumn = row.Table.Columns(buildingStoreyNameIdentity.Key)
            containedByNameColumn = row.Table.Columns(containedByNameIdentity.Key)
            containedType = row.Table.Columns(containedByTypeIdentity.Key)

            If (nameColumn IsNot Nothing) Then row.Cells.Add(nameColumn.Key, Name)
            If (containedByNameColumn IsNot Nothing) Then row.Cells.Add(containedByNameColumn.Key, Me.Name)
            If (containedType IsNot Nothing) Then row.Cells.Add(containedType.Key, _NaturalTableName)

            Return True

        End If

        ' The range is half-open, [LowestPoint, HighestPoint). A centre exactly on a boundary,
        ' such as 3 between storeys 0–3 and 3–6, goes to the upper storey. This way no centre
        ' matches two adjacent storeys.
        If center >= Me.LowestPoint AndAlso center < Me.HighestPoint Then

            Me.IncludedProducts.Add(row.Reference)

            nameColumn = row.Table.Columns(buildingStoreyNameIdentity.Key)
            containedByNameColumn = row.Table.Columns(containedByNameIdentity.Key)
            containedType = row.Table.Columns(containedByTypeIdentity.Key)

            If (nameColumn IsNot Nothing) Then row.Cells.Add(nameColumn.Key, Name)
            If (containedByNameColumn IsNot Nothing) Then row.Cells.Add(containedByNameColumn.Key, Name)
            If (containedType IsNot Nothing) Then row.Cells.Add(containedType.Key, _NaturalTableName)

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Tries to add a product to the building storey in a non-exclusive way
    ''' </summary>
    ''' <param name="row">The product row to be added</param>
    ''' <returns>True if successfully added, else, false</returns>
    <Obsolete>
    Public Function TryAddProductNonExclusive(ByVal row As Row, ByVal AABB As AxisAlignedBoundingBox, ByVal checkBuilding As Boolean) As Boolean

        ' Unlike TryAddProduct, this version writes no cells and tests for overlap, not for the
        ' centre. A product can therefore be accepted by several storeys.
        If Me.IncludedProducts.Contains(row.Reference) Then Return False

        If checkBuilding Then

            Dim storey As Row = Nothing

            Dim result As Boolean = TryGetStoreyRow(row, storey)

            If result = True AndAlso Not (storey = Me._ifcStoreyRow) Then
                Return False
            End If

        End If

        If Me.OnlyOne = True Then

            Me.IncludedProducts.Add(row.Reference)

            Return True

        End If

        If Me.FirstItem = True Then

            ' Since ZMin is never above ZMax for a box, this amounts to ZMin <= HighestPoint, so
            ' any box starting at or below the top qualifies.
            If AABB.ZMin <= Me.HighestPoint OrElse AABB.ZMax <= Me.HighestPoint Then

                Me.IncludedProducts.Add(row.Reference)

                Return True

            Else

                Return False

            End If

        End If


        If Me.LastItem = True Then

            ' Likewise this amounts to ZMax >= LowestPoint.
            If AABB.ZMin >= Me.LowestPoint OrElse AABB.ZMax >= Me.LowestPoint Then

                Me.IncludedProducts.Add(row.Reference)

                Return True

            Else

                Return False

            End If

        End If

        ' The box spans the whole storey, with both ends outside or on its bounds.
        If Me.LowestPoint >= AABB.ZMin AndAlso Me.HighestPoint <= AABB.ZMax Then

            Me.IncludedProducts.Add(row.Reference)
            Return True

        End If

        ' Either end of the box lies within the closed range [LowestPoint, HighestPoint]. A box
        ' touching a shared boundary is therefore accepted by both adjacent storeys.
        If AABB.ZMin >= Me.LowestPoint AndAlso AABB.ZMin <= Me.HighestPoint Then

            Me.IncludedProducts.Add(row.Reference)

            Return True

        ElseIf AABB.ZMax >= Me.LowestPoint AndAlso AABB.ZMax <= Me.HighestPoint Then

            Me.IncludedProducts.Add(row.Reference)

            Return True

        Else

            Return False
        End If

    End Function

End Class

End Namespace
