' Wraps a row that links an IfcOpeningElement to the IfcElement that fills it, with one typed
' property for each reference column. Each getter resolves the stored row through
' Factory.GetWrapper and returns it only when the wrapper has the expected type, otherwise
' Nothing. Each setter stores the Row of the given wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelFillsElement
    Inherits IfcRelConnects


    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCConstants.IFCRELFILLSELEMENT)
        ' The table key is the constant for this entity, so the new wrapper is bound to that
        ' table.
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatingOpeningElement : IfcOpeningElement
    ''' </summary>
    Public Property RelatingOpeningElement() As IfcOpeningElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELFILLSELEMENT.RELATINGOPENINGELEMENT))
            ' A row that does not resolve and a wrapper of another entity type both give Nothing
            ' rather than an exception.
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcOpeningElement Then
                Return DirectCast(wrapper, IfcOpeningElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcOpeningElement)
            SetReferencedRow(IFCRELFILLSELEMENT.RELATINGOPENINGELEMENT, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' RelatedBuildingElement : IfcElement
    ''' </summary>
    Public Property RelatedBuildingElement() As IfcElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELFILLSELEMENT.RELATEDBUILDINGELEMENT))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return DirectCast(wrapper, IfcElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcElement)
            ' value must not be Nothing, since its Row is read before storing.
            SetReferencedRow(IFCRELFILLSELEMENT.RELATEDBUILDINGELEMENT, value.Row)
        End Set
    End Property

End Class
End Namespace
