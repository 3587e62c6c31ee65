' Holds an ordered list of style references and converts them between stored rows and wrapper
' objects. Each read builds a new list and each write replaces the stored row list. Edits
' therefore reach the model only when the list is assigned back through Styles.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPresentationStyleAssignment is a Semantic data model object
    '''</summary>
    '''<remarks>
    ''' <para>ifc ifcpresentationstyleassignment Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
    '''</remarks>   ''' <seealso cref="IfcPresentationStyleAssignment"/>
    Public Class IfcPresentationStyleAssignment
        Inherits Ifc2x3Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Without a MyBase call, the parameterless Ifc2x3Base constructor runs first. There is no
        ''' flag constructor, so a subclass can reach this class only through the row or model
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            Dim ent_tbl As Table = model.Tables(OMFR_IfcPresentationStyleAssignment)
            SetTable(ent_tbl, False)
        End Sub

        Public Property Styles As List(Of Ifc2x3Base)
            Get
                Dim l As New List(Of Ifc2x3Base)
                Dim row_list As List(Of Row) = GetReferencedRowList(OMFR_IfcPresentationStyleAssignment_Styles)
                ' A stored list that is Nothing or empty yields an empty result. Styles whose
                ' wrapper is Nothing are left out, so the count returned can be lower than the
                ' stored count.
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
                Dim row_list As New List(Of Row)
                ' Every element must be non-null, since its Row is read directly.
                For Each e As Ifc2x3Base In v
                    row_list.Add(e.Row)
                Next
                SetReferencedRowList(OMFR_IfcPresentationStyleAssignment_Styles, row_list)
            End Set
        End Property

    End Class
End Namespace
