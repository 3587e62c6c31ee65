' Wraps a table row as a waste terminal type whose only own attribute, PredefinedType, is kept as
' a plain string through the base string helpers.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcWasteTerminalType
    Inherits IfcFlowTerminalType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1001494)
        SetTable(t, False)
    End Sub


    Public Property PredefinedType() As String
        Get
            Return GetStringValue(1001552)
        End Get
        Set(value As String)
            ' The string is not checked against allowed values before it is stored.
            SetStringValueIfChanged(1001552, value)
        End Set
    End Property


End Class
End Namespace
