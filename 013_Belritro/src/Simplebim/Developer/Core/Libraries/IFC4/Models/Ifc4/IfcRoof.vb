Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Wraps a row of the IfcRoof table; the extra data is the roof's PredefinedType.
''' </summary>
Public Class IfcRoof
    Inherits IfcBuildingElement

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        ' True only selects the base constructor that takes no row; the IfcRoof table is bound
        ' next.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcRoof)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The PredefinedType attribute defines the type of the roof more precisely.
    ''' </summary>
    ''' <remarks>Allowed values are defined in the type IfcRoofTypeEnum.</remarks>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(AttributeNames.PredefinedType)
        End Get
        Set(value As String)
            ' The string is stored as given; nothing here checks it against IfcRoofTypeEnum.
            SetStringValueIfChanged(AttributeNames.PredefinedType, value)
        End Set
    End Property

End Class
End Namespace
