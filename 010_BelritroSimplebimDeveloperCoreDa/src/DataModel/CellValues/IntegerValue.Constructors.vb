' Holds a single integer cell value, where the parameterless constructor gives zero, and equality
' and hashing both depend only on that stored integer, so equal values hash alike.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.IO
Imports System.Globalization

Namespace DataModel.CellValues

    ''' <summary>Represents an integer value.</summary>
    Partial Public NotInheritable Class IntegerValue
        Inherits CellValueSingle

        Private Const IntegerStr As String = "Integer"
        Private _value As Integer


        ''' <summary>Initializes new instance</summary>
        Public Sub New(ByVal value As Integer)
            _value = value
        End Sub

        ''' <summary>Creates new instance.</summary>
        Public Sub New()
            Me.New(0)
        End Sub

        ''' <summary>
        ''' Formats with the current culture, so the text can differ between machines with different
        ''' regional settings.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.CurrentCulture)
        End Function


        Public Overrides Function GetHashCode() As Integer
            Return _value.GetHashCode()
        End Function

        ''' <summary>
        ''' Values of any other cell type, and Nothing, compare unequal, because the type test fails
        ''' before the cast is tried.
        ''' </summary>
        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            Return TypeOf (other) Is IntegerValue _
                   AndAlso _value = DirectCast(other, IntegerValue).Value
        End Function





    End Class

End Namespace
