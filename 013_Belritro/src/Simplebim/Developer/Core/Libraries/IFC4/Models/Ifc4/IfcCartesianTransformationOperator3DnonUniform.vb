Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' This class has no protected dummy constructor, so it ends the chain of model-created 3D operator
''' classes.
''' </summary>
Public Class IfcCartesianTransformationOperator3DnonUniform
 Inherits IfcCartesianTransformationOperator3D

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCartesianTransformationOperator3DnonUniform entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCartesianTransformationOperator3DnonUniform entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' This bypasses the 3D parent's model constructor, so only this class's table is set.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(472414))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator3DnonUniform attribute "Scale2".
    '' </summary>
    Public Property Scale2() As Double?
        Get 
            Return GetDoubleValue(GetString(108274))
        End Get
        Set
            ' Scale2 and Scale3 use separate column keys from each other and from the inherited
            ' Scale.
            SetDoubleValueIfChanged(GetString(108274), value)
         End Set
    End Property

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator3DnonUniform attribute "Scale3".
    '' </summary>
    Public Property Scale3() As Double?
        Get 
            Return GetDoubleValue(GetString(108394))
        End Get
        Set
            SetDoubleValueIfChanged(GetString(108394), value)
         End Set
    End Property

End Class

End Namespace
