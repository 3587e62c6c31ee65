Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper that links a representation item to its styles; Item, Styles and Name map to
    ''' attributes of the row.
    ''' </summary>
    Public Class IfcStyledItem
        Inherits IfcRepresentationItem

        ''' <summary>
        ''' IfcStyledItem
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstyleditem.htm
        ''' Ontology:
        ''' constraint(ifc:IfcRepresentationItem, ifc:isSubTypeOf, URIRef("https://w3id.org/digitalbuildings/ifc/core/entity#Item"), owl:Class)
        '''      constraint(ifc:IfcStyledItem, ifc:isSubTypeOf, ifc:IfcRepresentationItem, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(476654)
            SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Returns or sets the value of attribute [1] Item as defined in IFC
        ''' </summary>
        Public Property Item As IfcRepresentationItem
            Get
                Dim r As Ifc4Base = GetWrapper(GetReferencedRow("Item"))
                ' TypeOf also accepts subclasses, so the result may be any derived representation
                ' item; anything else yields Nothing.
                If r IsNot Nothing AndAlso TypeOf r Is IfcRepresentationItem Then
                    Return DirectCast(r, IfcRepresentationItem)
                End If
                Return Nothing
            End Get
            Set
                SetReferencedRow("Item", If(Value Is Nothing, Nothing, Value.Row))
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [2] Styles as defined in IFC
        ''' </summary>
        Public Property Styles As List(Of Ifc4Base)
            Get
                ' A new list is built on every read, so adding to or removing from it does not
                ' change the model; assign the property to write back.
                Dim l As New List(Of Ifc4Base)
                Dim ml As List(Of Row) = GetReferencedRowList("Styles")
                ' A missing or empty reference list gives an empty list, never Nothing.
                If ml IsNot Nothing AndAlso ml.Count > 0 Then
                    For Each r As Row In ml
                        Dim w As Ifc4Base = GetWrapper(r)
                        ' Rows without a wrapper are skipped, so the result can be shorter than
                        ' the stored list.
                        If w IsNot Nothing AndAlso TypeOf w Is Ifc4Base Then
                            l.Add(w)
                        End If
                    Next
                End If
                Return l
            End Get
            Set(value As List(Of Ifc4Base))
                ' Replaces the whole stored list and keeps the caller's order.
                Dim l As New List(Of Row)
                For Each w As Ifc4Base In value
                    l.Add(w.Row)
                Next
                SetReferencedRowList("Styles", l)
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value of attribute [3] Name as defined in IFC
        ''' </summary>
        Public Property Name As String
            Get
                Return GetStringValue("Name")
            End Get
            Set
                SetStringValueIfChanged("Name", Value)
            End Set
        End Property


    End Class

End Namespace
