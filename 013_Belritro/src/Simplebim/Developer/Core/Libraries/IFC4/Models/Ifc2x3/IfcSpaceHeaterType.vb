Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Adds only PredefinedType, stored as a plain string. Its value is not checked against any
    ''' fixed list here.
    ''' </summary>
    Public Class IfcSpaceHeaterType
        Inherits IfcEnergyConversionDeviceType

#Region "Entity Property"
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region

        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            MyBase.New(True)
            ' The dummy base build runs first, then the instance is bound to the
            ' "IfcSpaceHeaterType" table. This key string must match the table name.
            Dim table = model.Tables.Item("IfcSpaceHeaterType")
            SetTable(table, False)
        End Sub

    End Class
End Namespace
