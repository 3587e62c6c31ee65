' Wraps a data-cube row as a geometric representation sub-context. It inherits every context
' property and adds a typed parent reference plus scale and view attributes. The model constructor
' reaches the parent's protected rowless constructor before binding a table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeometricRepresentationSubContext
    Inherits IfcGeometricRepresentationContext

    Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub

    ''' <summary>
    ''' A sub-context can itself be stored as the parent, since it is also an
    ''' IfcGeometricRepresentationContext. If the referenced row wraps to any unrelated class, the
    ''' getter returns Nothing.
    ''' </summary>
    Public Property ParentContext As IfcGeometricRepresentationContext
        Get
            Dim ifcObject = Factory.GetWrapper(GetReferencedRow("ParentContext"))
            If(ifcObject IsNot Nothing AndAlso TypeOf ifcObject Is IfcGeometricRepresentationContext)
                Return DirectCast(ifcObject,IfcGeometricRepresentationContext)
            End If
            Return Nothing
        End Get
        Set(value As IfcGeometricRepresentationContext)
            SetReferencedRow("ParentContext",value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Nullable; Nothing means no scale is set, which is not the same as 0.0.
    ''' </summary>
    Public Property TargetScale As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("TargetScale")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("TargetScale", value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a free string; no check ties it to UserDefinedTargetView.
    ''' </summary>
    Public Property TargetView As String
        Get
            Return GetStringValue("TargetView")
        End Get
        Set(value As String)
            SetStringValueIfChanged("TargetView",value)
        End Set
    End Property

    ''' <summary>
    ''' Read and written independently of TargetView under its own column key.
    ''' </summary>
    Public Property UserDefinedTargetView As String
        Get
            Return GetStringValue("UserDefinedTargetView")
        End Get
        Set(value As String)
            SetStringValueIfChanged("UserDefinedTargetView",value)
        End Set
    End Property
End Class

End Namespace
