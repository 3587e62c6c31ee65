' Maps a column's value kind, and for floating-point columns also its unit kind, to a localized
' data type label from the project resources. The one shared function is the only entry point, and
' the class cannot be instantiated. Every label is a resource string, so the text follows the
' resource culture in use.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Helpers

    Public Class ColumnHelper

        ''' <summary>
        ''' Private, so the class serves only as a holder of the shared function.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <remarks>Nach Einführung von Datum und Zeit vorerst temporäre Lösung bis komplette Analyse durchgeführt wurde!!!</remarks>
        Public Shared Function GetDataTypeForColumnType(colType As ColumnType, unitType As UnitType) As String

            ' Every branch, including both Case Else arms, assigns this before the single return.
            Dim result As String

            Select Case colType

                Case ColumnType.Double

                    ' Floating-point columns are labelled by their unit. For example,
                    ' ColumnType.Double with UnitType.Length yields PropTypeLengthMeasure, while
                    ' the same column with UnitType.Other yields the generic measure-value label.
                    Select Case unitType

                        Case UnitType.Temperature
                            result = My.Resources.PropTypeTemperatureMeasure

                        Case UnitType.Mass
                            result = My.Resources.PropTypeMassMeasure

                        Case UnitType.Power
                            result = My.Resources.PropTypePowerMeasure

                        Case UnitType.ThermalTransmittance
                            result = My.Resources.PropTypeThermalTransmittanceMeasure

                        Case UnitType.Time
                            result = My.Resources.PropTypeTimeMeasure

                        Case UnitType.VolumetricFlowrate
                            result = My.Resources.PropTypeVolumetricFlowrateMeasure

                        Case UnitType.Length
                            result = My.Resources.PropTypeLengthMeasure

                        Case UnitType.Area
                            result = My.Resources.PropTypeAreaMeasure

                        Case UnitType.Volume
                            result = My.Resources.PropTypeVolumeMeasure

                        Case UnitType.Other
                            result = My.Resources.PropTypeMeasureValue

                        ' A Double column whose unit kind is not listed above gets the unknown
                        ' label, not the plain decimal label.
                        Case Else
                            result = My.Resources.PropTypeUnknown

                    End Select
                ' Non-numeric kinds ignore unitType entirely, so a String column returns the text
                ' label whatever unit is passed.
                Case ColumnType.String
                    result = My.Resources.PropTypeText
                Case ColumnType.Integer
                    result = My.Resources.PropTypeWholeNumber
                Case ColumnType.Double
                    result = My.Resources.PropTypeDecimalNumber
                Case ColumnType.Boolean
                    result = My.Resources.PropTypeYesNo
                Case ColumnType.Logical
                    result = My.Resources.PropTypeLogical
                Case ColumnType.Date
                    result = My.Resources.PropTypeDate
                Case ColumnType.DateTime
                    result = My.Resources.PropTypeDateTime
                Case ColumnType.TimeOfDay
                    result = My.Resources.PropTypeTimeOfDay
                ' Selection and library columns (kinds this ColumnType does not have) get the
                ' unknown label of Case Else.
                Case Else
                    result = My.Resources.PropTypeUnknown

            End Select

            Return result

        End Function

    End Class

End Namespace
