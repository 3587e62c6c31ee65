' Wraps a row of the "TRNSFRMR" table and adds one string column, "PRDFNDTYP", to
' IfcEnergyConversionDevice.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTransformer
    Inherits IfcEnergyConversionDevice
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TRNSFRMR")
        Me.SetTable(table, false)
    End Sub
    
    ''' <summary>
    ''' The value is free text read and written as a plain string, so nothing in this class
    ''' restricts it to a fixed set of names.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue("PRDFNDTYP")
        End Get
        Set
            Me.SetStringValueIfChanged("PRDFNDTYP", value)
        End Set
    End Property
End Class
End Namespace
