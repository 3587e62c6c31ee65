Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Like the 2D operator, this class has a protected dummy constructor, so the 3D nonuniform
''' subclass can bind its own table.
''' </summary>
Public Class IfcCartesianTransformationOperator3D
 Inherits IfcCartesianTransformationOperator

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   ''' <summary>
    ''' Constructor for initialization purposes with specified table. Attention: do not use to add relationship to the database.
    ''' </summary>
   Protected Sub New(ByVal dummy As Boolean)
      ' This leaves the table unbound; derived model constructors call SetTable right after it.
      MyBase.New(dummy) 
   End Sub

    '' <summary>
    '' Creates a new IfcCartesianTransformationOperator3D entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCartesianTransformationOperator3D entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(472328))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator3D attribute "Axis3".
    '' </summary>
    Public Property Axis3() As IfcDirection
        Get 
            Return TryCast(Factory.GetWrapper(GetReferencedRow(GetString(4158))), IfcDirection)
        End Get
        Set
            ' A value of Nothing clears the reference. A referenced row that
            ' is not an IfcDirection reads back as Nothing.
            SetReferencedRow(GetString(4158), If(value IsNot Nothing, value.Row, Nothing))
        End Set
    End Property

End Class

End Namespace
