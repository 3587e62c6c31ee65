' Wraps a data-cube row as a geometric representation context. Scalar columns become nullable
' properties, while reference columns are turned back into wrapper objects through
' Factory.GetWrapper. TrueNorth checks the type of the wrapper it gets back; WorldCoordinateSystem
' does not. The protected rowless constructor is what IfcGeometricRepresentationSubContext reaches
' through MyBase.New(True).
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeometricRepresentationContext
    Inherits IfcRepresentationContext

    Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


    ''' <summary>
    ''' Kept as a nullable integer; Nothing means no dimension is stored.
    ''' </summary>
    Public Property CoordinateSpaceDimension As Integer?
        Get
            Return GetIntegerValue("CoordinateSpaceDimension")
        End Get
        Set(value As Integer?)
            SetIntegerValueIfChanged("CoordinateSpaceDimension", value)
        End Set
    End Property

    Public Property Precision As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("Precision")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("Precision", value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapper unchecked as the general Ifc2x3Base type, so callers must test its
    ''' concrete class themselves. The setter stores only the wrapper's Row.
    ''' </summary>
    Public Property WorldCoordinateSystem As Ifc2x3Base
        Get
            Return Factory.GetWrapper(GetReferencedRow("WorldCoordinateSystem"))
        End Get
        Set(value As Ifc2x3Base)
            SetReferencedRow("WorldCoordinateSystem",value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing both when no row is referenced and when the referenced row wraps to some
    ''' other class. For example, a reference to a row whose wrapper is not IfcDirection reads back
    ''' as Nothing even though a reference is stored.
    ''' </summary>
    Public Property TrueNorth As IfcDirection
        Get
            Dim ifcObject = Factory.GetWrapper(GetReferencedRow("TrueNorth"))
            If(ifcObject IsNot Nothing AndAlso TypeOf ifcObject Is IfcDirection)
                Return DirectCast(ifcObject,IfcDirection)
            End If
            Return Nothing
        End Get
        Set(value As IfcDirection)
            SetReferencedRow("TrueNorth",value.Row)
        End Set
    End Property
End Class

End Namespace
