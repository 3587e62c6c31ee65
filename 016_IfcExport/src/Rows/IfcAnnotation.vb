''' <summary>
''' The IFC measure type names that RowModel.RowItem.GetValueTypeNameFromCol hands out for a unit
''' (written from that caller, issue 21; the types IfcAnnotation of part 013 hold no such names).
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

End Class
