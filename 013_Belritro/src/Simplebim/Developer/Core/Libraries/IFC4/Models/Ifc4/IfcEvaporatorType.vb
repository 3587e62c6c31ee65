' Typed wrapper over a row of the "IfcEvaporatorType" table that gives string access to its
' PredefinedType column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEvaporatorType
    Inherits IfcEnergyConversionDeviceType
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set
            Me.SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        MyBase.New(True)
        ' The literal must equal the table key in the model; the False argument is passed to
        ' SetTable as given.
        Dim table = model.Tables("IfcEvaporatorType")
        SetTable(table, False)
    End Sub
End Class
End Namespace
