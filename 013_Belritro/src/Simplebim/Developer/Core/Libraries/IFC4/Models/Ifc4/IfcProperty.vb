' Abstract base that gives every property wrapper the Name and Description string fields. Both
' constructors are protected, so only subclasses create instances, and each passes its argument
' straight up the chain.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcProperty
    Inherits IfcPropertyAbstraction
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The Boolean only selects this overload over the row one; the concrete subclasses call
    ''' SetTable after it returns.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Property Name As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProperty.Name)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProperty.Name, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProperty.Description)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProperty.Description, value)
        End Set
    End Property
End Class
End Namespace
