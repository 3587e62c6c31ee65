' Wraps a row that links an IfcElement to an IfcFeatureElementAddition and exposes both ends as
' typed wrappers. The getters resolve through Factory.GetWrapper and return Nothing for a row that
' is missing or of the wrong type. The setters store the Row of the supplied wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelProjectsElement
    Inherits IfcRelDecomposes


    ''' <summary>
    ''' Wraps a row already present in the data cube.
    ''' </summary>
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCConstants.IFCRELPROJECTSELEMENT)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatingElement : IfcElement
    ''' </summary>
    Public Property RelatingElement() As IfcElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELPROJECTSELEMENT.RELATINGELEMENT))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return DirectCast(wrapper, IfcElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcElement)
            SetReferencedRow(IFCRELPROJECTSELEMENT.RELATINGELEMENT, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' RelatedFeatureElement : IfcFeatureElementAddition
    ''' </summary>
    Public Property RelatedFeatureElement() As IfcFeatureElementAddition
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELPROJECTSELEMENT.RELATEDFEATUREELEMENT))
            ' The check is against IfcFeatureElementAddition, so a row that wraps any other kind
            ' of feature element gives Nothing.
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcFeatureElementAddition Then
                Return DirectCast(wrapper, IfcFeatureElementAddition)
            End If
            Return Nothing
        End Get
        Set(value As IfcFeatureElementAddition)
            ' A Nothing value cannot be stored this way, since value.Row is read first.
            SetReferencedRow(IFCRELPROJECTSELEMENT.RELATEDFEATUREELEMENT, value.Row)
        End Set
    End Property

End Class
End Namespace
