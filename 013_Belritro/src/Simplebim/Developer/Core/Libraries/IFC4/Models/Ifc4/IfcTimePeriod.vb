' Wraps a row of the "TMPRD" table, with start and end values kept as plain strings in columns
' "STRTM" and "ENDTM".
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTimePeriod
    Inherits Ifc4Base
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    ''' <summary>
    ''' This constructor makes no explicit MyBase call, so Ifc4Base's parameterless constructor runs
    ''' before SetTable binds the table.
    ''' </summary>
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TMPRD")
        Me.SetTable(table, false)
    End Sub
    
    ''' <summary>
    ''' The times are not parsed or compared, so nothing here checks that the end follows the start.
    ''' </summary>
    Public Property StartTime As String
        Get
            Return Me.GetStringValue("STRTM")
        End Get
        Set
            Me.SetStringValueIfChanged("STRTM", value)
        End Set
    End Property
    
    Public Property EndTime As String
        Get
            Return Me.GetStringValue("ENDTM")
        End Get
        Set
            Me.SetStringValueIfChanged("ENDTM", value)
        End Set
    End Property
End Class
End Namespace
