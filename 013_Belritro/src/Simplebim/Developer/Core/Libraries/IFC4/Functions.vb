Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' The IFC4 helpers 017's layers call (GUID check template, flat layer), written from those
    ''' callers. The GlobalId form is the same in both schemas, so it is the IFC2x3 library's.
    ''' </summary>
    Public NotInheritable Class Functions

        Private Const IFC_GUID_DIGITS As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_$"

        Private Sub New()
        End Sub

        Public Shared Function GetIfcGuid(value As Guid) As String
            Return IFC2x3.Functions.GetIfcGuid(value)
        End Function

        ''' <summary>
        ''' True for a GlobalId in IFC form: 22 digits of the IFC base-64 alphabet, the first one
        ''' holding only the top 2 of the 128 bits (0 to 3).
        ''' </summary>
        Public Shared Function IsValidIfcGuid(value As String) As Boolean
            If value Is Nothing OrElse value.Length <> 22 OrElse IFC_GUID_DIGITS.IndexOf(value(0)) > 3 Then Return False
            For Each digit In value
                If IFC_GUID_DIGITS.IndexOf(digit) < 0 Then Return False
            Next
            Return True
        End Function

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

    ' Names 017's flat layer uses as its own keys (predefined-type containment, the flat-layer table
    ' identity, the header and data-type rows it drops), each holding its own name.
    Public NotInheritable Class PredefinedTypes
        Public Const PredefinedTypeContainedBy As String = "PredefinedTypeContainedBy"
    End Class

    Public NotInheritable Class INamespace
        Public Const PredefinedTypeNamespace As String = "PredefinedTypeNamespace"
    End Class

    Public NotInheritable Class Identifiers
        Public NotInheritable Class PredefinedTypes
            Public Const FlatLayer As String = "FlatLayer"
        End Class
    End Class

    Public NotInheritable Class Base
        Public Const TableHeader As String = "TableHeader"
        Public Const TableDataTypes As String = "TableDataTypes"
    End Class

End Namespace
