Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Query

    ''' <summary>
    ''' Written for the build from its caller, Expression.ValidateExpression, which gives the calc
    ''' manager one value of each variable's column type to check the formula's result type.
    ''' </summary>
    Friend Module ColumnTypeExtensions

        ''' <summary>
        ''' A sample value of the column type, as a calc-manager formula.
        ''' </summary>
        <Extension>
        Friend Function Convert(type As ColumnType) As String
            Select Case type
                Case ColumnType.Boolean, ColumnType.Logical
                    Return "TRUE"
                Case ColumnType.Double, ColumnType.Integer, ColumnType.MeasureValue,
                     ColumnType.Date, ColumnType.DateTime, ColumnType.TimeOfDay
                    Return "1"
                Case Else
                    Return """a"""
            End Select
        End Function

    End Module

End Namespace
