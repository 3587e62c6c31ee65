' Wraps a table row as a vibration isolator type whose only own attribute, PredefinedType, is a
' plain string read and written through the base string helpers.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVibrationIsolatorType
    Inherits IfcDiscreteAccessoryType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1000806)
        SetTable(t, False)
    End Sub


    Public Property PredefinedType() As String
        Get
            Return GetStringValue(1000872)
        End Get
        Set(value As String)
            ' Any string is accepted; nothing here checks it against a set of allowed values.
            SetStringValueIfChanged(1000872, value)
        End Set
    End Property


End Class
End Namespace
