' Extends a presentation layer with a list of style references, which are read and written the
' same way as the inherited AssignedItems. Construction goes through the parent's flag constructor
' so that only this subclass's own table is bound.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPresentationLayerWithStyle is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpresentationlayerwithstyle ifcpresentationlayerassignment Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPresentationLayerWithStyle"/>
Public Class IfcPresentationLayerWithStyle
    Inherits IfcPresentationLayerAssignment

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        ' Calling the parent's model constructor instead would first bind the
        ' IfcPresentationLayerAssignment table and then this one. The flag constructor binds
        ' nothing.
        MyBase.New(True)
        Dim ent_tbl As Table = model.Tables(OMFR_IfcPresentationLayerWithStyle)
        SetTable(ent_tbl, False)
    End Sub

    Public Property LayerStyles As List(Of Ifc2x3Base)
        Get
            ' Wraps each stored style row through Factory.GetWrapper and drops rows that yield
            ' Nothing. A missing or empty list returns an empty list.
            Dim l As New List(Of Ifc2x3Base)
            Dim row_list As List(Of Row) = GetReferencedRowList(OMFR_IfcPresentationLayerWithStyle_LayerStyles)
            If Not row_list Is Nothing AndAlso row_list.Count > 0 Then
                For Each r As Row In row_list
                    Dim style As Ifc2x3Base = Factory.GetWrapper(r)
                    If (Not style Is Nothing) AndAlso TypeOf style Is Ifc2x3Base Then
                        l.Add(style)
                    End If
                Next
            End If
            Return l
        End Get
        Set(v As List(Of Ifc2x3Base))
            ' Overwrites all style references with the rows of v, in its order. Setting an empty
            ' list stores an empty reference list.
            Dim row_list As New List(Of Row)
            For Each e As Ifc2x3Base In v
                row_list.Add(e.Row)
            Next
            SetReferencedRowList(OMFR_IfcPresentationLayerWithStyle_LayerStyles, row_list)
        End Set
    End Property

End Class
End Namespace
