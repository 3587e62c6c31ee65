Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' This class has no protected dummy constructor, so a subclass could not bind its own table
''' through it.
''' </summary>
Public Class IfcCartesianTransformationOperator2DnonUniform
 Inherits IfcCartesianTransformationOperator2D

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCartesianTransformationOperator2DnonUniform entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCartesianTransformationOperator2DnonUniform entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' This skips the 2D parent's model constructor, so the parent's table is never set on this
        ' row.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(472222))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator2DnonUniform attribute "Scale2".
    '' </summary>
    Public Property Scale2() As Double?
        Get 
            ' This uses its own column key, separate from the 3D nonuniform Scale2, so the two
            ' classes do not share a value.
            Return GetDoubleValue(GetString(108154))
        End Get
        Set
            SetDoubleValueIfChanged(GetString(108154), value)
         End Set
    End Property

End Class

End Namespace
