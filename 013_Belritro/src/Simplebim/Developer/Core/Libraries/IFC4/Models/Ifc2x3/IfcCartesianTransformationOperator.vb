' Abstract base for transformation operator wrappers, with its values held in a data model row.
' Reference properties read the referenced row and turn it into a typed wrapper through
' Factory.GetWrapper. Writes store the given wrapper's Row under the same attribute name. Scale is
' a nullable number kept in the same row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcCartesianTransformationOperator
    Inherits IfcGeometricRepresentationItem

    Protected Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The Boolean constructor lets concrete subclasses build an unbound wrapper before they attach
    ''' it to their own table.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Property Axis1() As IfcDirection
        Get
            ' TryCast gives Nothing instead of throwing when the wrapper is not an IfcDirection.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Axis1")), IfcDirection)
        End Get
        Set(ByVal Value As IfcDirection)
            ' Value.Row is read directly, so Nothing cannot be passed here.
            Me.SetReferencedRow("Axis1", Value.Row)
        End Set
    End Property

    Public Property Axis2() As IfcDirection
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Axis2")), IfcDirection)
        End Get
        Set(ByVal Value As IfcDirection)
            Me.SetReferencedRow("Axis2", Value.Row)
        End Set
    End Property

    Public Property LocalOrigin() As IfcCartesianPoint
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("LocalOrigin")), IfcCartesianPoint)
        End Get
        Set(ByVal Value As IfcCartesianPoint)
            Me.SetReferencedRow("LocalOrigin", Value.Row)
        End Set
    End Property

    Public Property Scale() As Double?
        Get
            Return Me.GetDoubleValue("Scale")
        End Get
        Set(ByVal Value As Double?)
            Me.SetDoubleValueIfChanged("Scale", Value)
        End Set
    End Property

End Class
End Namespace
