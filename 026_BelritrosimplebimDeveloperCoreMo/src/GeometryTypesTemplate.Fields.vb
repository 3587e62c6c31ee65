' Called by GeometryTypesTemplate's constructor and declared nowhere. Its only field,
' geometryTypesClassification, is a cube's classification, and a template is made before it
' meets a model (no cube is reachable from here), so nothing can be set yet: CreateGeometryTypesTable
' sets it from the model.
Partial Public Class GeometryTypesTemplate

    Private Shared Sub InitializeFields(ByVal template As GeometryTypesTemplate)
    End Sub

End Class
