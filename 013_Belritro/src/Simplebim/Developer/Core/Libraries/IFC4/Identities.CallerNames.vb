Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ''' <summary>
    ''' Address attribute names 017's flat layer appends (IFCFlatLayer.AddressParts.vb), each the attribute
    ''' name after "Address_".
    ''' </summary>
    Public NotInheritable Class AttributeName
        Public Const Address_AddressType As String = "AddressType"
        Public Const Address_Purpose As String = "Purpose"
        Public Const Address_AddressLines As String = "AddressLines"
        Public Const Address_Town As String = "Town"
        Public Const Address_Region As String = "Region"
        Public Const Address_PostalCode As String = "PostalCode"
        Public Const Address_Country As String = "Country"
        Public Const Address_FloorName As String = "FloorName"
        Public Const Address_BuildingName As String = "BuildingName"
        Public Const Address_SiteName As String = "SiteName"
    End Class

    ''' <summary>
    ''' Entity identity keys 017's flat layer tests tables for (IFCFlatLayer.AddressParts.vb).
    ''' </summary>
    Public NotInheritable Class Entities
        Public Const IfcAddress As String = "IFC4:IfcAddress"
        Public Const IfcBuildingAddress As String = "IFC4:IfcBuildingAddress"
        Public Const IfcProcess As String = "IFC4:IfcProcess"
    End Class

End Class
End Namespace
