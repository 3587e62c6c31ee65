' Exposes three string columns of a row in the "TEXTSTYLTXTMD" table as properties. Each is read
' with GetStringValue and written through SetStringValueIfChanged under its own column key.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextStyleTextModel
    Inherits IfcPresentationItem
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' No row is passed here, so this constructor chains to the base's Boolean constructor
        ' instead of the row one. SetTable then attaches the instance to the table looked up by
        ' key.
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TEXTSTYLTXTMD")
        Me.SetTable(table, false)
    End Sub
    
    Public Property TextAlign As String
        Get
            Return Me.GetStringValue("TEXTALN")
        End Get
        Set
            Me.SetStringValueIfChanged("TEXTALN", value)
        End Set
    End Property
    
    Public Property TextDecoration As String
        Get
            Return Me.GetStringValue("TEXTDCRT")
        End Get
        Set
            Me.SetStringValueIfChanged("TEXTDCRT", value)
        End Set
    End Property
    
    Public Property TextTransform As String
        Get
            Return Me.GetStringValue("TXTTRNF")
        End Get
        Set
            Me.SetStringValueIfChanged("TXTTRNF", value)
        End Set
    End Property
End Class
End Namespace
