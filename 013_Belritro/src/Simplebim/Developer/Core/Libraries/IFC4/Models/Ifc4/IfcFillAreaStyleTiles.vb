' Wraps a tiles style row with two lists of references, tiling vectors and styled items, and a
' nullable scale. Each list getter maps referenced rows to wrappers through the factory and keeps
' only those of the expected type. Each setter collects the rows of the given wrappers, in order,
' and writes them as the new reference list. Construction either adopts an existing row or binds
' to the model's tiles table after the base is built with True.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFillAreaStyleTiles
        Inherits IfcGeometricRepresentationItem

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFillAreaStyleTiles)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes



        Property TilingPattern() As List(Of IfcVector)
            Get
                ' Every read returns a new list, so changes made to it are not written back unless
                ' the list is assigned to the property again.
                Dim value As New List(Of IfcVector)
                Dim v As Ifc4Base
                Dim objectList As List(Of Row) = GetReferencedRowList(DcConstants.IfcFillAreaStyleTiles_TilingPattern)
                If objectList IsNot Nothing AndAlso objectList.Count > 0 Then
                    For Each element In objectList
                        v = factory.GetWrapper(element)
                        ' Rows whose wrapper is Nothing or not an IfcVector are skipped. For
                        ' example, four referenced rows where one wraps as another type give three
                        ' vectors.
                        If v IsNot Nothing AndAlso TypeOf v Is IfcVector Then
                            value.Add(CType(v, IfcVector))
                        End If
                    Next
                End If
                Return value
            End Get
            Set(value As List(Of IfcVector))
                ' The setter replaces the whole reference list with the rows of the given vectors.
                ' Neither the list nor any element may be Nothing.
                Dim objectList As New List(Of Row)
                For Each element In value
                    objectList.Add(element.Row)
                Next
                SetReferencedRowList(DcConstants.IfcFillAreaStyleTiles_TilingPattern, objectList)
            End Set
        End Property

        Property Tiles() As List(Of IfcStyledItem)
            Get
                Dim value As New List(Of IfcStyledItem)
                Dim v As Ifc4Base
                Dim objectList As List(Of Row) = GetReferencedRowList(DcConstants.IfcFillAreaStyleTiles_Tiles)
                If objectList IsNot Nothing AndAlso objectList.Count > 0 Then
                    For Each element In objectList
                        v = factory.GetWrapper(element)
                        ' Same filter as TilingPattern, here keeping only IfcStyledItem wrappers.
                        ' An empty or Nothing row list yields an empty list.
                        If v IsNot Nothing AndAlso TypeOf v Is IfcStyledItem Then
                            value.Add(CType(v, IfcStyledItem))
                        End If
                    Next
                End If
                Return value
            End Get
            Set(value As List(Of IfcStyledItem))
                ' Element order is kept when the rows are collected, so the stored references
                ' match the list passed in.
                Dim objectList As New List(Of Row)
                For Each element In value
                    objectList.Add(element.Row)
                Next
                SetReferencedRowList(DcConstants.IfcFillAreaStyleTiles_Tiles, objectList)
            End Set
        End Property

        Property TilingScale() As Nullable(Of Double)
            Get
                ' A plain double column, read as Nullable(Of Double), unlike the measure accessor
                ' used for the hatching angle.
                Return GetDoubleValue(DcConstants.IfcFillAreaStyleTiles_TilingScale)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFillAreaStyleTiles_TilingScale, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
