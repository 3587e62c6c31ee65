Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcAnnotationFillArea</c>
''' </summary>
''' 
''' <remarks>
''' IfcAnnotationFillArea (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcGeometricRepresentationItem"/>)
''' The annotation fill area defines the boundary of an area. It consists of an outer boundary, and optional list of inner boundaries. 
''' </remarks>
Public Class IfcAnnotationFillArea
    Inherits IfcGeometricRepresentationItem

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAnnotationFillArea"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAnnotationFillArea"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcAnnotationFillArea")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the outer boundary.
    ''' </summary>
    ''' <value> The outer boundary. </value>
    Public Property OuterBoundary As IfcCurve
        Get
            ' A missing reference and a row that is not a curve both read as Nothing rather than
            ' failing the cast.
            Dim ifcCore = Me.Factory.GetWrapper(GetReferencedRow("OuterBoundary"))
            If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcCurve Then
                Return CType(ifcCore, IfcCurve)
            End If
            Return Nothing
        End Get
        Set(value As IfcCurve)
            ' value must not be Nothing, because its Row is read before anything is stored.
            SetReferencedRow("OuterBoundary", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets inner boundaries.
    ''' </summary>
    ''' <value> The inner boundaries. </value>
    Public Property InnerBoundaries As List(Of IfcCurve)
        Get
            ' A new list is built on every read, so changing it does not change the model. Assign
            ' a list back to store changes.
            Dim result As List(Of IfcCurve) = New List(Of IfcCurve)
            Dim ifcCoreRows = Me.GetReferencedRowList("InnerBoundaries")
            If ifcCoreRows IsNot Nothing AndAlso ifcCoreRows.Count > 0 Then
                Dim ifcCore As Ifc4Base
                For Each row As DataCube.DataModel.Row In ifcCoreRows
                    ifcCore = Me.Factory.GetWrapper(row)
                    ' Rows that are not curves are dropped, so Count can be lower than the stored
                    ' row count. Otherwise order follows the stored rows.
                    If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcCurve Then
                        result.Add(CType(ifcCore, IfcCurve))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcCurve))
            ' Rows are collected first and stored in one call, so a Nothing list or item throws
            ' before the stored list is touched.
            Dim rows = New List(Of DataCube.DataModel.Row)
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList("InnerBoundaries", rows)
        End Set
    End Property

#End Region

End Class
End Namespace
