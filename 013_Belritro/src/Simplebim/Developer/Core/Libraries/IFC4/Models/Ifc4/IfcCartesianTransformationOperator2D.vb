Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Subclasses call the protected dummy constructor instead of New(model), so only the most derived
''' class's table is set on a new row.
''' </summary>
Public Class IfcCartesianTransformationOperator2D
 Inherits IfcCartesianTransformationOperator

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   ''' <summary>
    ''' Constructor for initialization purposes with specified table. Attention: do not use to add relationship to the database.
    ''' </summary>
   Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy) 
   End Sub

    '' <summary>
    '' Creates a new IfcCartesianTransformationOperator2D entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCartesianTransformationOperator2D entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' MyBase.New must be the first statement, so the table can only be bound after it, by
        ' SetTable.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(472136))
        SetTable(table, False)
    End Sub

End Class

End Namespace
