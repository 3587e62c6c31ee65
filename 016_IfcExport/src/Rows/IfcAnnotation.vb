''' <summary>
''' The IFC measure type names that RowModel.RowItem.GetValueTypeNameFromCol hands out for a unit,
''' and the unit labels GetUnitDescription gives for them (written from those callers;
''' the types IfcAnnotation of part 013 hold no such names).
''' </summary>
Friend NotInheritable Class IfcAnnotation

    Private Sub New()
    End Sub

    Friend NotInheritable Class ValueTypeName

        Private Sub New()
        End Sub

        Friend Const [INTEGER] As String = "IfcInteger"
        Friend Const LENGTH_MEASURE As String = "IfcLengthMeasure"
        Friend Const MASS As String = "IfcMassMeasure"
        Friend Const VOLUME_MEASURE As String = "IfcVolumeMeasure"
        Friend Const AREA_MEASURE As String = "IfcAreaMeasure"
        Friend Const RATIO_MEASURE As String = "IfcRatioMeasure"

    End Class

    Friend NotInheritable Class ValueUnitName

        Private Sub New()
        End Sub

        Friend Const Count As String = "count"
        Friend Const M As String = "m"
        Friend Const KG As String = "kg"
        Friend Const M3 As String = "m3"
        Friend Const M2 As String = "m2"
        Friend Const Percent As String = "%"

    End Class

End Class
