Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' A path built from an ordered list of oriented edges, stored in "ifcpaths".
''' </summary>
Public Class IfcPath
    Inherits IfcTopologicalRepresentationItem

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcpaths" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item("ifcpaths")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' edgelist, IfcOrientedEdge
    ''' </summary>
    Public Property EdgeList As List(Of IfcOrientedEdge)
        Get
            ' A new list on every call, ordered as the stored row list. Rows that do not wrap as
            ' IfcOrientedEdge are dropped, so the returned edges can be fewer than those stored.
            Dim result As New List(Of IfcOrientedEdge)
            Dim rowList As List(Of Row) = GetReferencedRowList("edgelist")
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As Ifc2x3Base = Factory.GetWrapper(row)
                    If Not item Is Nothing AndAlso TypeOf item Is IfcOrientedEdge Then
                        result.Add(item)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcOrientedEdge))
            Dim rowList As New List(Of Row)
            ' value must not be Nothing. Edges are passed on in the given order, which is the
            ' order along the path.
            For Each el As IfcOrientedEdge In value
                rowList.Add(el.Row)
            Next
            SetReferencedRowList("edgelist", rowList)
        End Set
    End Property

#End Region

End Class
End Namespace
