' Exposes a flow-control relationship row as one flow element plus a list of control elements. The
' list property builds a new list of wrappers on every read, so edits to the returned list reach
' the row only if the list is assigned back through the setter. The setter passes the rows of the
' assigned list to SetReferencedRowList. The single reference follows the same path: resolve with
' GetReferencedRow and Factory.GetWrapper, then check the type.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelFlowControlElements
    Inherits IfcRelConnects


    ''' <summary>
    ''' Used when the row already exists in a table.
    ''' </summary>
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCConstants.IFCRELFLOWCONTROLELEMENTS)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatedControlElements : SET [1:?] OF IfcDistributionControlElement
    ''' </summary>
    Public Property RelatedControlElements() As List(Of IfcDistributionControlElement)
        Get
            Dim objects As New List(Of IfcDistributionControlElement)
            Dim list As List(Of Row) = GetReferencedRowList(IFCRELFLOWCONTROLELEMENTS.RELATEDCONTROLELEMENTS)
            ' A missing row list and an empty one both go straight to the empty result.
            If Not list Is Nothing AndAlso list.Count > 0 Then
                Dim wrapper As Ifc4Base
                For Each row As Row In list
                    wrapper = Factory.GetWrapper(row)
                    If Not wrapper Is Nothing Then
                        ' For example, rows that resolve to a control element, to Nothing and to a
                        ' flow element give a one-item list.
                        If TypeOf wrapper Is IfcDistributionControlElement Then
                            ' The implicit narrowing from Ifc4Base succeeds here because of the
                            ' TypeOf test just above.
                            objects.Add(wrapper)
                        End If
                    End If
                Next
            End If
            Return objects
        End Get
        Set(value As List(Of IfcDistributionControlElement))
            Dim list As New List(Of Row)
            ' The order of value, and any duplicates in it, carry over to the row list unchanged.
            For Each item In value
                list.Add(item.Row)
            Next
            SetReferencedRowList(IFCRELFLOWCONTROLELEMENTS.RELATEDCONTROLELEMENTS, list)
        End Set
    End Property

    ''' <summary>
    ''' RelatingFlowElement : IfcDistributionFlowElement
    ''' </summary>
    Public Property RelatingFlowElement() As IfcDistributionFlowElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELFLOWCONTROLELEMENTS.RELATINGFLOWELEMENT))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcDistributionFlowElement Then
                Return DirectCast(wrapper, IfcDistributionFlowElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcDistributionFlowElement)
            ' value must not be Nothing, because value.Row is read.
            SetReferencedRow(IFCRELFLOWCONTROLELEMENTS.RELATINGFLOWELEMENT, value.Row)
        End Set
    End Property

End Class
End Namespace
