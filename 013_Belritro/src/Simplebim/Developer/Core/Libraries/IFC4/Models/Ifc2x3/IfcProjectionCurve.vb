' Annotation curve wrapper with no attributes of its own. The model constructor binds a new
' instance to the IfcProjectionCurve table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProjectionCurve : Inherits IfcAnnotationCurveOccurrence


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProjectionCurve"), False)
        End Sub

    End Class

End Namespace
