Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    ' Called by part 026's FlatLayer (CreateMeasureColumns), as part 013's IFC4 Functions.GetUnits.
    Partial Public Class Functions

        ''' <summary>
        ''' The units the model holds, by unit type.
        ''' </summary>
        Public Shared Function GetUnits(model As Model) As Dictionary(Of UnitType, UnitDefinitionBase)
            Dim result As New Dictionary(Of UnitType, UnitDefinitionBase)
            For Each unit In model.Units
                result(unit.UnitType) = unit
            Next
            Return result
        End Function

    End Class

End Namespace
