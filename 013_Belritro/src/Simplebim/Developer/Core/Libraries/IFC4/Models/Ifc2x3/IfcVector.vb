' Wraps a table row as a vector item. Its orientation is a reference to another row, which
' Factory.GetWrapper turns back into an IfcDirection when read.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVector
    Inherits IfcGeometricRepresentationItem

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    ''' <summary>
    ''' True goes to the base constructor first, then SetTable binds the new object to this type's
    ''' table taken from model.Tables.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1000386)
        SetTable(t, False)
    End Sub


    Public Property Orientation() As IfcDirection
        Get
            ' If the reference is missing, or wraps to any type other than IfcDirection, the
            ' getter returns Nothing instead of failing on the cast.
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(1000422))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDirection Then Return DirectCast(wrapper, IfcDirection) Else Return Nothing
        End Get
        Set(value As IfcDirection)
            ' value must not be Nothing, since its Row is read directly.
            SetReferencedRow(1000422, value.Row)
        End Set
    End Property


End Class
End Namespace
