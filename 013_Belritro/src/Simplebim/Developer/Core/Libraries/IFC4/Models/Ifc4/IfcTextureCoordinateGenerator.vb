' Concrete texture-coordinate wrapper bound to the "TEXCOORDGNRT" table. It adds a string column
' "MD" and a list of doubles in column "PRMTR" to the inherited Maps list.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextureCoordinateGenerator
    Inherits IfcTextureCoordinate
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TEXCOORDGNRT")
        Me.SetTable(table, false)
    End Sub
    
    Public Property Mode As String
        Get
            Return Me.GetStringValue("MD")
        End Get
        Set
            Me.SetStringValueIfChanged("MD", value)
        End Set
    End Property
    
    ''' <summary>
    ''' The list goes straight through GetDoubleValueList and SetDoubleValueList, with no check on
    ''' its length or values here.
    ''' </summary>
    Public Property Parameter As System.Collections.Generic.List(Of Double)
        Get
            Return Me.GetDoubleValueList("PRMTR")
        End Get
        Set
            Me.SetDoubleValueList("PRMTR", value)
        End Set
    End Property
End Class
End Namespace
