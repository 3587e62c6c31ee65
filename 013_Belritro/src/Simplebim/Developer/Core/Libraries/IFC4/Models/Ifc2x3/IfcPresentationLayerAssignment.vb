' Represents a presentation layer with a name, a description, an identifier and an ordered list of
' referenced items. The strings map to single columns. AssignedItems converts between the stored
' row references and wrapper objects, building a fresh list on each read and rebuilding the row
' list on each write. Subclasses use the protected flag constructor to skip this class's table
' binding.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPresentationLayerAssignment is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpresentationlayerassignment Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPresentationLayerAssignment"/>
Public Class IfcPresentationLayerAssignment
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(ByVal dummy As Boolean)
    End Sub

    ''' <summary>
    ''' With no base call, the parameterless Ifc2x3Base constructor runs before this entity's table
    ''' is bound.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        Dim ent_tbl As Table = model.Tables(OMFR_IfcPresentationLayerAssignment)
        SetTable(ent_tbl, False)
    End Sub

    Public Property Name As String
        Get
            Return GetStringValue(OMFR_IfcPresentationLayerAssignment_Name)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPresentationLayerAssignment_Name, v)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(OMFR_IfcPresentationLayerAssignment_Description)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPresentationLayerAssignment_Description, v)
        End Set
    End Property

    Public Property AssignedItems As List(Of Ifc2x3Base)
        Get
            ' A new list is built on every read, so adding to it or removing from it leaves the
            ' model unchanged until the list is assigned back.
            Dim l As New List(Of Ifc2x3Base)
            Dim row_list As List(Of Row) = GetReferencedRowList(OMFR_IfcPresentationLayerAssignment_AssignedItems)
            ' A missing or empty reference list gives an empty list, never Nothing.
            If Not row_list Is Nothing AndAlso row_list.Count > 0 Then
                For Each r As Row In row_list
                    ' Rows whose wrapper comes back as Nothing are skipped. For example, three
                    ' stored references with one unwrappable row return two items, in stored
                    ' order.
                    Dim item As Ifc2x3Base = Factory.GetWrapper(r)
                    If (Not item Is Nothing) AndAlso TypeOf item Is Ifc2x3Base Then
                        l.Add(item)
                    End If
                Next
            End If
            Return l
        End Get
        Set(v As List(Of Ifc2x3Base))
            Dim row_list As New List(Of Row)
            ' Replaces the whole reference list in the order given. Both v and each of its
            ' elements must be non-null, since both are dereferenced.
            For Each e As Ifc2x3Base In v
                row_list.Add(e.Row)
            Next
            SetReferencedRowList(OMFR_IfcPresentationLayerAssignment_AssignedItems, row_list)
        End Set
    End Property

    Public Property Identifier As String
        Get
            Return GetStringValue(OMFR_IfcPresentationLayerAssignment_Identifier)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPresentationLayerAssignment_Identifier, v)
        End Set
    End Property

End Class
End Namespace
