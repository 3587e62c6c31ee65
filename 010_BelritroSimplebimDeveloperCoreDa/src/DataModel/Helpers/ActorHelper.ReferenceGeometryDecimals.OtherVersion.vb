Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

' Members of ActorHelper.BooleanOperationInstance.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' A specific amount of digits after the comma is recommended 
        ''' for each unit system to avoid too fine drawing optimization.
        ''' </summary>
        ''' <param name="model">Model to determine unit system</param>
        ''' <param name="decimals">Recommended number of digits after the comma</param>
        Public Sub GetReferenceGeometryDecimals(model As Model, ByRef decimals As Integer)
            ' Decimals per unit keep drawing resolution near one millimetre or finer. Meter 3
            ' gives 0.001 m, centimeter 1 gives 1 mm, millimeter 1 gives 0.1 mm, inch 3 gives
            ' 0.001 in and foot 2 gives 0.01 ft.
            Dim unit As DimensionalUnitName
            unit = GetLengthUnit(model)
            Select Case unit
                Case DimensionalUnitName.Metre
                    decimals = 3
                Case DimensionalUnitName.Millimetre
                    decimals = 1
                Case DimensionalUnitName.Micrometer
                    ' Micrometers are already finer than any other listed unit, so rounding goes
                    ' to whole units.
                    decimals = 0
                Case DimensionalUnitName.Inch
                    decimals = 3
                Case DimensionalUnitName.Foot
                    decimals = 2
                Case DimensionalUnitName.Centimetre
                    decimals = 1
                Case Else
                    ' Any unit not listed above gets the same 3 decimals as meters.
                    decimals = 3
            End Select
        End Sub

End Class
End Namespace
